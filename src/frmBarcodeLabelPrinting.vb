' Builds barcode labels for stock items and either previews or prints them. Rows come from a stock
' query into listView1 (by name and category search, or by a typed or scanned code), or from a
' purchase grid passed to PrintPurchaseBarcodeLabels. Both paths turn rows into
' BarcodeLabelPrintItem objects, one per copy, and hand them to ExecuteConfiguredBarcodePrint.
' CreateBarcodePrintDocument copies the items and the field visibility settings into form fields
' that BarcodeLabelsPrintPage reads page by page, and CleanupBarcodePrintDocument must run
' afterwards to detach the handlers and reset that state. Inline editors over the list let the
' user pick an expiry and change copy counts per row, while form-level key handling tells fast
' scanner input apart from typing.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports ZXing

Public Class frmBarcodeLabelPrinting
    ''' <summary>
    ''' One printed label. Each copy of a row becomes its own instance, and all copies of a row
    ''' share the same BarcodeImage array, which holds a PNG encoding of Barcode.
    ''' </summary>
    Private Class BarcodeLabelPrintItem
        Public Property CompanyName As String = ""
        Public Property CompanyPhone As String = ""
        Public Property ExpiryDateText As String = ""
        Public Property ProductName As String = ""
        Public Property ProductCode As String = ""
        Public Property SellingPrice As Decimal
        Public Property Barcode As String = ""
        Public Property BarcodeImage As Byte()
    End Class

    ''' <summary>
    ''' Sub-item positions in listView1 rows as filled by BindBarcodeItems and
    ''' AddScannedBarcodeItem: 0 code, 1 name, 2 category, 3 barcode, 4 quantity, 5 copies, 6
    ''' expiry. Code that writes the copies or expiry cell pads missing sub-items first, so these
    ''' indexes must stay in step with the column order.
    ''' </summary>
    Private Const BarcodeColumnIndex As Integer = 3
    Private Const QtyColumnIndex As Integer = 4
    Private Const CopiesColumnIndex As Integer = 5
    Private Const ExpiryColumnIndex As Integer = 6
    ''' <summary>
    ''' Row whose expiry cell cmbLabelExpiry is currently editing; Nothing while the combo is
    ''' hidden.
    ''' </summary>
    Private _editingExpiryItem As ListViewItem
    ''' <summary>
    ''' Preview paper size in PaperSize units of hundredths of an inch, so 2.5 by 1.7 inches; with
    ''' the 8-unit margins the printable label area is 234 by 154.
    ''' </summary>
    Private Const BarcodePreviewPaperWidth As Integer = 250
    Private Const BarcodePreviewPaperHeight As Integer = 170

    Dim st As String
    ''' <summary>
    ''' State shared between CreateBarcodePrintDocument and the PrintPage handler: the items to
    ''' print, the index of the next one, the layout mode and the field visibility flags. Because it
    ''' lives on the form, only one print document can use it at a time.
    ''' </summary>
    Private _barcodePrintItems As List(Of BarcodeLabelPrintItem) = New List(Of BarcodeLabelPrintItem)()
    Private _barcodePrintIndex As Integer = 0
    Private _barcodeLabelLayoutMode As Integer = 0
    Private _showCompany As Boolean = True
    Private _showPhone As Boolean = True
    Private _showName As Boolean = True
    Private _showExpiry As Boolean = True
    Private _showPrice As Boolean = True
    Private _showCode As Boolean = True
    Private _copiesInlineEditor As TextBox
    Private _editingCopiesItem As ListViewItem
    ''' <summary>
    ''' Scanner capture state: the characters gathered so far, when the last one arrived, which
    ''' control had focus when capture began, and whether fast typing has been seen.
    ''' ResetScannerCapture clears all four together.
    ''' </summary>
    Private _scannerBuffer As String = ""
    Private _scannerLastCharAt As DateTime = DateTime.MinValue
    Private _scannerSourceControl As Control = Nothing
    Private _scannerDetected As Boolean = False
    ''' <summary>
    ''' A character counts as scanner input when it follows the previous one within 120 ms; codes
    ''' shorter than 3 characters are ignored when Enter arrives.
    ''' </summary>
    Private Const ScannerCharThresholdMs As Integer = 120
    Private Const ScannerMinCodeLength As Integer = 3
    ''' <summary>
    ''' Name of an optional checkbox column in the purchase grid; when the grid lacks it, every row
    ''' counts as selected for printing.
    ''' </summary>
    Public Const PurchaseBarcodeSelectionColumnName As String = "PurchasePrintBarcode"

    ''' <summary>
    ''' Parses the pipe-separated expiry list from the stock query, normalizes each entry to MM/yyyy
    ''' and stores the distinct months in date order on the expiry cell's Tag for the combo editor.
    ''' The cell text shows the earliest month. Entries that do not parse are dropped, two entries
    ''' in the same month collapse into one key, and an empty input leaves an empty list and empty
    ''' cell text.
    ''' </summary>
    Private Sub SetBarcodeExpiryOptions(item As ListViewItem, rawDates As String)
        Dim sortedDates As New SortedDictionary(Of Date, String)
        Dim parts As String() = rawDates.Split("|"c)
        Dim expiryItems As List(Of String)

        For Each part In parts
            Dim normalized As String = FormatBarcodeExpiry(part)

            If normalized = "" Then
                Continue For
            End If

            ' ParseExact cannot fail here, since FormatBarcodeExpiry returns either empty text
            ' (skipped above) or MM/yyyy; keying by Date makes the dictionary sort by year then
            ' month rather than as strings.
            Dim expiryDate As Date = Date.ParseExact(normalized, "MM/yyyy", Globalization.CultureInfo.InvariantCulture)
            sortedDates(expiryDate) = normalized
        Next

        ' Pads the row so index 6 exists even when fewer sub-items were added.
        Do While item.SubItems.Count <= ExpiryColumnIndex
            item.SubItems.Add("")
        Loop

        expiryItems = New List(Of String)(sortedDates.Values)
        item.SubItems(ExpiryColumnIndex).Tag = expiryItems
        item.SubItems(ExpiryColumnIndex).Text = If(expiryItems.Count > 0, expiryItems(0), "")
    End Sub

    ''' <summary>
    ''' Every mouse-up first closes an open expiry combo; only a left click on an expiry cell that
    ''' has at least one option reopens it over that cell. The copies editor is closed too, so two
    ''' inline editors are never shown at once.
    ''' </summary>
    Private Sub ExpiryCell_MouseUp(sender As Object, e As MouseEventArgs) Handles listView1.MouseUp
        HideExpiryEditor()

        If e.Button <> MouseButtons.Left Then Exit Sub

        Dim hitInfo As ListViewHitTestInfo = listView1.HitTest(e.Location)

        If hitInfo.Item Is Nothing OrElse hitInfo.SubItem Is Nothing Then Exit Sub
        If hitInfo.Item.SubItems.IndexOf(hitInfo.SubItem) <> ExpiryColumnIndex Then Exit Sub

        Dim expiryItems As List(Of String) = TryCast(hitInfo.SubItem.Tag, List(Of String))

        If expiryItems Is Nothing OrElse expiryItems.Count = 0 Then Exit Sub

        HideInlineCopiesEditor()

        _editingExpiryItem = hitInfo.Item
        cmbLabelExpiry.Items.Clear()

        For Each expiryItem In expiryItems
            cmbLabelExpiry.Items.Add(expiryItem)
        Next

        ' Preselects the month currently shown and drops the list open so one more click picks a
        ' value.
        cmbLabelExpiry.SelectedItem = hitInfo.SubItem.Text
        cmbLabelExpiry.Bounds = hitInfo.SubItem.Bounds
        cmbLabelExpiry.Visible = True
        cmbLabelExpiry.BringToFront()
        cmbLabelExpiry.Focus()
        cmbLabelExpiry.DroppedDown = True
    End Sub

    ''' <summary>
    ''' Writes only the chosen text back; the option list in Tag stays as it is. The ListView check
    ''' skips rows that were removed from the list, for example by Clear, while the combo was open.
    ''' </summary>
    Private Sub ExpirySelectionCommitted(sender As Object, e As EventArgs) Handles cmbLabelExpiry.SelectionChangeCommitted
        If _editingExpiryItem Is Nothing OrElse _editingExpiryItem.ListView IsNot listView1 Then Exit Sub

        _editingExpiryItem.SubItems(ExpiryColumnIndex).Text = Convert.ToString(cmbLabelExpiry.SelectedItem)
    End Sub

    Private Sub HideExpiryEditor()
        cmbLabelExpiry.Visible = False
        _editingExpiryItem = Nothing
    End Sub

    Private Sub ExpiryEditor_Leave(sender As Object, e As EventArgs) Handles cmbLabelExpiry.Leave
        HideExpiryEditor()
    End Sub

    ''' <summary>
    ''' Scrolling or resizing moves cells away from the combo's fixed bounds, so the editor is
    ''' closed rather than left floating over the wrong cell.
    ''' </summary>
    Private Sub ExpiryEditor_GridChanged(sender As Object, e As EventArgs) Handles listView1.MouseWheel, listView1.SizeChanged
        HideExpiryEditor()
    End Sub
    ''' <summary>
    ''' The copies editor is created after InitializeComponent because it is added to listView1's
    ''' child controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        InitializeCopiesInlineEditor()
    End Sub
    ''' <summary>
    ''' New rows are never selected. A missing selection column, or a null or DBNull cell, counts as
    ''' selected, so grids without the checkbox print every row; otherwise the cell value is
    ''' converted to Boolean.
    ''' </summary>
    Public Shared Function IsPurchaseRowSelectedForBarcode(row As DataGridViewRow) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then Return False
        If row.DataGridView Is Nothing OrElse Not row.DataGridView.Columns.Contains(PurchaseBarcodeSelectionColumnName) Then Return True

        Dim rawValue As Object = row.Cells(PurchaseBarcodeSelectionColumnName).Value

        If rawValue Is Nothing OrElse IsDBNull(rawValue) Then Return True

        Return Convert.ToBoolean(rawValue)
    End Function

    ''' <summary>
    ''' Entry point for printing labels from a purchase grid. EndEdit commits a checkbox the user is
    ''' still editing so its value is read; if the commit fails nothing prints. A hidden instance of
    ''' this form is created only to build the items and run the configured print mode, and it is
    ''' disposed afterwards. Exceptions from printing, such as an unavailable configured printer,
    ''' are not caught here.
    ''' </summary>
    Public Shared Sub PrintPurchaseBarcodeLabels(owner As IWin32Window, purchaseGrid As DataGridView)
        If purchaseGrid Is Nothing Then Exit Sub
        If Not purchaseGrid.EndEdit() Then Exit Sub

        Using frm As New frmBarcodeLabelPrinting()
            Dim items As List(Of BarcodeLabelPrintItem) = frm.BuildBarcodeItemsFromPurchaseGrid(purchaseGrid)

            If items.Count = 0 Then
                MessageBox.Show("لا توجد أصناف محددة وصالحة لطباعة الباركود في الفاتورة الحالية.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            frm.ExecuteConfiguredBarcodePrint(items)
        End Using
    End Sub

    ''' <summary>
    ''' Renders the text as a Code 128 image of 560 by 160 pixels with a 2-pixel margin and no
    ''' human-readable text under the bars, then returns it as PNG bytes; the label drawers decode
    ''' these bytes and scale them into their barcode rectangles.
    ''' </summary>
    Private Function GenerateBarcodeBytes(code As String) As Byte()
        Dim writer = New BarcodeWriter()
        writer.Format = BarcodeFormat.CODE_128
        writer.Options = New ZXing.Common.EncodingOptions With {
            .Width = 560,
            .Height = 160,
            .Margin = 2,
            .PureBarcode = True
        }

        Using bitmap As Bitmap = writer.Write(code)
            Using stream = New MemoryStream()
                bitmap.Save(stream, ImageFormat.Png)
                Return stream.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The copies editor is a child of listView1, so its Bounds are in the list view's client
    ''' coordinates, the same space as the SubItem.Bounds that BeginInlineCopiesEdit uses.
    ''' </summary>
    Private Sub InitializeCopiesInlineEditor()
        _copiesInlineEditor = New TextBox With {
            .Visible = False,
            .BorderStyle = BorderStyle.FixedSingle,
            .TextAlign = HorizontalAlignment.Center
        }

        listView1.Controls.Add(_copiesInlineEditor)

        AddHandler _copiesInlineEditor.KeyDown, AddressOf CopiesInlineEditor_KeyDown
        AddHandler _copiesInlineEditor.Leave, AddressOf CopiesInlineEditor_Leave
    End Sub

    ''' <summary>
    ''' Builds print items from the checked rows of listView1, one item per copy. Rows whose copies
    ''' cell is zero, blank or non-numeric are skipped, as are rows without any printable code. The
    ''' company name and phone are read once for the whole batch. The barcode image is generated
    ''' once per row and shared by its copies, so a row with 5 copies yields five items pointing to
    ''' the same byte array.
    ''' </summary>
    Private Function BuildBarcodeLabelPrintItems(copies As Integer) As List(Of BarcodeLabelPrintItem)
        Dim items As New List(Of BarcodeLabelPrintItem)
        Dim companyName As String = GetCompanyName()
        Dim companyPhone As String = GetCompanyPhone()

        For Each lstItem As ListViewItem In listView1.CheckedItems
            Dim itemCopies As Integer = GetItemCopies(lstItem)
            If itemCopies <= 0 Then Continue For

            Dim productCode As String = lstItem.Text.Trim()
            ' The product code wins over the barcode column; see ResolveBarcodePrintValue.
            Dim readableBarcode As String = ResolveBarcodePrintValue(lstItem.SubItems(BarcodeColumnIndex).Text, productCode)

            If readableBarcode = "" Then Continue For

            Dim barcodeImage As Byte() = GenerateBarcodeBytes(readableBarcode)
            Dim sellingPrice As Decimal = 0

            ' The row Tag holds the selling price as text written by the binding code; a missing
            ' or unparsable Tag leaves the price at 0.
            If lstItem.Tag IsNot Nothing Then
                Decimal.TryParse(lstItem.Tag.ToString(), sellingPrice)
            End If

            For copyIndex As Integer = 1 To itemCopies
                ' Expiry text is normalized again here, so a cell that holds no parseable month
                ' prints as blank.
                items.Add(New BarcodeLabelPrintItem With {
                    .CompanyName = companyName,
                    .CompanyPhone = companyPhone,
                    .ExpiryDateText = If(lstItem.SubItems.Count > ExpiryColumnIndex, FormatBarcodeExpiry(lstItem.SubItems(ExpiryColumnIndex).Text), ""),
                    .ProductName = lstItem.SubItems(1).Text.Trim(),
                    .ProductCode = productCode,
                    .SellingPrice = sellingPrice,
                    .Barcode = readableBarcode,
                    .BarcodeImage = barcodeImage
                })
            Next
        Next

        Return items
    End Function

    ''' <summary>
    ''' Builds print items from a purchase grid, reading each cell by column name and falling back
    ''' to a fixed position when that name is absent. Copies come from the whole part of the
    ''' purchased quantity plus bonus quantity, with at least one label per row. The price comes
    ''' from the grid's unit price when positive, otherwise from the product's stored selling price.
    ''' </summary>
    Private Function BuildBarcodeItemsFromPurchaseGrid(purchaseGrid As DataGridView) As List(Of BarcodeLabelPrintItem)
        Dim labelItems As New List(Of BarcodeLabelPrintItem)()
        Dim companyName As String = GetCompanyName()
        Dim companyPhone As String = GetCompanyPhone()

        For Each row As DataGridViewRow In purchaseGrid.Rows
            If Not IsPurchaseRowSelectedForBarcode(row) Then Continue For

            ' Reads the product ID from Column1, or from cell 0 when Column1 is missing; if that
            ' yields zero or less, it retries cell 0 directly, because the empty column name skips
            ' the named lookup.
            Dim productId As Integer = GetPurchaseGridIntegerCellValue(row, "Column1", 0)

            If productId <= 0 Then
                productId = GetPurchaseGridIntegerCellValue(row, "", 0)
            End If

            Dim productCode As String = GetPurchaseGridTextCellValue(row, "Column2", 1)
            Dim productName As String = GetPurchaseGridTextCellValue(row, "Column3", 2)
            Dim readableBarcode As String = ResolveBarcodePrintValue(GetPurchaseGridTextCellValue(row, "Column7", 3), productCode)
            Dim largeQty As Decimal = Math.Max(0D, GetPurchaseGridDecimalCellValue(row, "Column4", 5))
            ' A fallback index of -1 disables the positional fallback, so a grid without
            ' PurchaseBonusQty contributes 0; negative quantities are clamped to 0.
            Dim smallBonusQty As Decimal = Math.Max(0D, GetPurchaseGridDecimalCellValue(row, "PurchaseBonusQty", -1))
            ' Example: quantity 2.7 plus bonus 1 gives 3.7, truncated to 3 labels; a total of 0
            ' still gives 1 label.
            Dim itemCopies As Integer = GetDefaultCopiesFromQty(largeQty + smallBonusQty)
            Dim sellingPrice As Decimal
            Dim barcodeImage As Byte()

            ' Rows whose code and barcode are both blank produce no labels.
            If readableBarcode = "" Then Continue For

            sellingPrice = GetPurchaseGridDecimalCellValue(row, "PurchaseUnitPrice", -1)

            If sellingPrice <= 0D Then
                sellingPrice = GetProductSellingPrice(productId)
            End If

            barcodeImage = GenerateBarcodeBytes(readableBarcode.Trim())

            For copyIndex As Integer = 1 To itemCopies
                labelItems.Add(New BarcodeLabelPrintItem With {
                    .CompanyName = companyName,
                    .CompanyPhone = companyPhone,
                    .ExpiryDateText = FormatBarcodeExpiry(GetPurchaseGridTextCellValue(row, "Column8", 4)),
                    .ProductName = productName.Trim(),
                    .ProductCode = productCode.Trim(),
                    .SellingPrice = sellingPrice,
                    .Barcode = readableBarcode.Trim(),
                    .BarcodeImage = barcodeImage
                })
            Next
        Next

        Return labelItems
    End Function

    ''' <summary>
    ''' Chooses the text to encode: the trimmed product code when it is non-empty, otherwise the
    ''' trimmed raw barcode. Example: code A12 with barcode 9001 encodes A12; a blank code with the
    ''' same barcode encodes 9001; both blank gives an empty string, which callers treat as a row to
    ''' skip.
    ''' </summary>
    Private Function ResolveBarcodePrintValue(rawBarcode As String, productCode As String) As String
        Dim barcodeValue As String = If(productCode, "").Trim()

        If barcodeValue <> "" Then
            Return barcodeValue
        End If

        Return If(rawBarcode, "").Trim()
    End Function

    ''' <summary>
    ''' Returns a cell's value as text. A named column that exists takes priority; otherwise
    ''' fallbackIndex is used when it is in range, and a negative index means no fallback. Null
    ''' values become empty text, and any exception while reading is swallowed and also yields empty
    ''' text.
    ''' </summary>
    Private Function GetPurchaseGridTextCellValue(row As DataGridViewRow, columnName As String, fallbackIndex As Integer) As String
        Try
            If row Is Nothing Then Return ""

            If columnName <> "" AndAlso row.DataGridView IsNot Nothing AndAlso row.DataGridView.Columns.Contains(columnName) Then
                Return If(row.Cells(columnName).Value, "").ToString()
            End If

            If fallbackIndex >= 0 AndAlso fallbackIndex < row.Cells.Count Then
                Return If(row.Cells(fallbackIndex).Value, "").ToString()
            End If
        Catch
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Empty or unparsable text yields 0, since TryParse leaves the value at 0 on failure; parsing
    ''' follows the current culture.
    ''' </summary>
    Private Function GetPurchaseGridIntegerCellValue(row As DataGridViewRow, columnName As String, fallbackIndex As Integer) As Integer
        Dim rawValue As String = GetPurchaseGridTextCellValue(row, columnName, fallbackIndex).Trim()
        Dim value As Integer = 0

        Integer.TryParse(rawValue, value)
        Return value
    End Function

    ''' <summary>
    ''' Uses the current culture's number format; text it cannot parse yields 0, which callers treat
    ''' as no quantity or no price.
    ''' </summary>
    Private Function GetPurchaseGridDecimalCellValue(row As DataGridViewRow, columnName As String, fallbackIndex As Integer) As Decimal
        Dim rawValue As String = GetPurchaseGridTextCellValue(row, columnName, fallbackIndex).Trim()
        Dim value As Decimal = 0D

        Decimal.TryParse(rawValue, value)
        Return value
    End Function

    ''' <summary>
    ''' Looks up the product's stored selling price by ID. Non-positive IDs skip the query; a
    ''' missing row, a DBNull result or any database error all give 0.
    ''' </summary>
    Private Function GetProductSellingPrice(productId As Integer) As Decimal
        If productId <= 0 Then Return 0D

        Try
            Using con As New SqlConnection(cs)
                con.Open()

                Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(SellingPrice,0) FROM Product WHERE PID=@PID", con)
                    cmd.Parameters.AddWithValue("@PID", productId)

                    Dim value As Object = cmd.ExecuteScalar()

                    If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
                    Return Convert.ToDecimal(value)
                End Using
            End Using
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Copy count for purchase rows: the whole part of the quantity, at least 1. Example: 0.5
    ''' truncates to 0 and is raised to 1; 4.9 gives 4; values at or above Int32.MaxValue are capped
    ''' so Convert.ToInt32 cannot overflow.
    ''' </summary>
    Private Function GetDefaultCopiesFromQty(qty As Decimal) As Integer
        If qty <= 0D Then Return 1
        If qty >= Int32.MaxValue Then Return Int32.MaxValue

        Dim copies As Integer = Convert.ToInt32(Math.Truncate(qty))
        If copies <= 0 Then copies = 1
        Return copies
    End Function

    ''' <summary>
    ''' Default copy count for stock rows rounds up instead: 2.1 large units give 3 labels, 0.5
    ''' gives 1, and zero or negative stock also gives 1.
    ''' </summary>
    Private Function GetLargeUnitLabelCopies(largeQty As Decimal) As Integer
        If largeQty <= 0D Then Return 1
        If largeQty >= Int32.MaxValue Then Return Int32.MaxValue
        Return Math.Max(1, Convert.ToInt32(Math.Ceiling(largeQty)))
    End Function

    ''' <summary>
    ''' Reads the copies cell; a missing cell, non-numeric text or a negative number all count as 0,
    ''' so such rows are skipped when labels are built.
    ''' </summary>
    Private Function GetItemCopies(item As ListViewItem) As Integer
        If item Is Nothing OrElse item.SubItems.Count <= CopiesColumnIndex Then Return 0

        Dim copies As Integer = 0
        Integer.TryParse(item.SubItems(CopiesColumnIndex).Text.Trim(), copies)
        Return Math.Max(copies, 0)
    End Function

    ''' <summary>
    ''' Pads missing sub-items before writing and stores negative counts as 0.
    ''' </summary>
    Private Sub SetItemCopies(item As ListViewItem, copies As Integer)
        If item Is Nothing Then Exit Sub

        Do While item.SubItems.Count <= CopiesColumnIndex
            item.SubItems.Add("")
        Loop

        item.SubItems(CopiesColumnIndex).Text = Math.Max(copies, 0).ToString()
    End Sub

    ''' <summary>
    ''' Places the copies text box over the row's copies cell and focuses it with its text selected.
    ''' A cell with zero width or height, such as one in a collapsed column, cannot host the editor,
    ''' and the call does nothing. The box is inset by 1 pixel and kept at least 40 by 22 pixels so
    ''' it stays usable in narrow cells.
    ''' </summary>
    Private Sub BeginInlineCopiesEdit(item As ListViewItem)
        If item Is Nothing Then Exit Sub

        Do While item.SubItems.Count <= CopiesColumnIndex
            item.SubItems.Add("")
        Loop

        Dim cellBounds As Rectangle = item.SubItems(CopiesColumnIndex).Bounds

        If cellBounds.Width <= 0 OrElse cellBounds.Height <= 0 Then Exit Sub

        _editingCopiesItem = item
        _copiesInlineEditor.Bounds = New Rectangle(cellBounds.Left + 1, cellBounds.Top + 1, Math.Max(40, cellBounds.Width - 2), Math.Max(22, cellBounds.Height - 2))
        _copiesInlineEditor.Text = GetItemCopies(item).ToString()
        _copiesInlineEditor.Visible = True
        _copiesInlineEditor.BringToFront()
        _copiesInlineEditor.Focus()
        _copiesInlineEditor.SelectAll()
    End Sub

    ''' <summary>
    ''' Hides without writing back; callers that want to keep the typed value go through
    ''' TryCommitInlineCopiesEdit.
    ''' </summary>
    Private Sub HideInlineCopiesEditor()
        If _copiesInlineEditor IsNot Nothing Then
            _copiesInlineEditor.Visible = False
        End If

        _editingCopiesItem = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when the caller may continue: the editor was not open, was cancelled with blank
    ''' text, or held a valid count that was written to the row and mirrored in txtNoOfCopies.
    ''' Returns False on text that is not a non-negative integer, and the editor then stays open on
    ''' its row. Enter passes False, so blank text is rejected as invalid rather than treated as a
    ''' cancel.
    ''' </summary>
    Private Function TryCommitInlineCopiesEdit(Optional allowBlankCancel As Boolean = True) As Boolean
        If _copiesInlineEditor Is Nothing OrElse Not _copiesInlineEditor.Visible Then Return True
        If _editingCopiesItem Is Nothing Then
            HideInlineCopiesEditor()
            Return True
        End If

        Dim rawValue As String = _copiesInlineEditor.Text.Trim()

        If rawValue = "" AndAlso allowBlankCancel Then
            HideInlineCopiesEditor()
            Return True
        End If

        Dim copies As Integer = 0

        If Not Integer.TryParse(rawValue, copies) OrElse copies < 0 Then
            MessageBox.Show("الرجاء إدخال عدد نسخ صحيح.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Refocus is posted with BeginInvoke so it runs after the message box closes and after
            ' any focus change in progress, such as the Leave that triggered this commit.
            BeginInvoke(New Action(Sub()
                                       If _copiesInlineEditor IsNot Nothing Then
                                           _copiesInlineEditor.Focus()
                                           _copiesInlineEditor.SelectAll()
                                       End If
                                   End Sub))
            Return False
        End If

        SetItemCopies(_editingCopiesItem, copies)
        txtNoOfCopies.Text = copies.ToString()
        HideInlineCopiesEditor()
        Return True
    End Function

    ''' <summary>
    ''' Selected rows take priority; when none are selected, the checked rows are used. Returns an
    ''' empty list when there are neither.
    ''' </summary>
    Private Function GetTargetItemsForCopiesUpdate() As List(Of ListViewItem)
        Dim targets As New List(Of ListViewItem)

        For Each item As ListViewItem In listView1.SelectedItems
            targets.Add(item)
        Next

        If targets.Count = 0 Then
            For Each item As ListViewItem In listView1.CheckedItems
                targets.Add(item)
            Next
        End If

        Return targets
    End Function

    ''' <summary>
    ''' Writes the same count to every target row, or warns when there is none.
    ''' </summary>
    Private Sub ApplyCopiesToTargetItems(copies As Integer)
        Dim items As List(Of ListViewItem) = GetTargetItemsForCopiesUpdate()

        If items.Count = 0 Then
            MessageBox.Show("الرجاء تحديد صنف واحد على الأقل من القائمة.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        For Each item As ListViewItem In items
            SetItemCopies(item, copies)
        Next
    End Sub

    ''' <summary>
    ''' Asks for one count for all target rows, starting from the first target's current count.
    ''' InputBox returns empty text on cancel, which exits without change; a valid count is applied
    ''' and shown in txtNoOfCopies.
    ''' </summary>
    Private Sub PromptAndApplyCopiesForSelectedItems()
        Dim targets As List(Of ListViewItem) = GetTargetItemsForCopiesUpdate()
        Dim initialValue As Integer

        If targets.Count = 0 Then Exit Sub

        initialValue = GetItemCopies(targets(0))

        Dim rawValue As String = InputBox("اكتب عدد النسخ للأصناف المحددة:", "عدد النسخ", initialValue.ToString(), Me.Left + 120, Me.Top + 120).Trim()

        If rawValue = "" Then Exit Sub

        Dim copies As Integer = 0

        If Not Integer.TryParse(rawValue, copies) OrElse copies < 0 Then
            MessageBox.Show("الرجاء إدخال عدد نسخ صحيح.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ApplyCopiesToTargetItems(copies)
        txtNoOfCopies.Text = copies.ToString()
    End Sub

    ''' <summary>
    ''' Previews without selecting the configured printer, so the preview opens even when that
    ''' printer is unavailable, and uses the small preview paper size. The Finally block resets the
    ''' shared print state even if the dialog throws.
    ''' </summary>
    Private Sub ShowBarcodeLabelsPreview(items As List(Of BarcodeLabelPrintItem))
        If items Is Nothing OrElse items.Count = 0 Then Exit Sub

        Using printDoc As PrintDocument = CreateBarcodePrintDocument(items, CompanySettingsHelper.GetPersistedBarcodePrinterName(), False, True)
            Try
                Using previewDialog As New PrintPreviewDialog()
                    previewDialog.Document = printDoc
                    previewDialog.UseAntiAlias = True
                    previewDialog.Width = 1200
                    previewDialog.Height = 800
                    previewDialog.ShowDialog(Me)
                End Using
            Finally
                CleanupBarcodePrintDocument(printDoc)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Sends straight to the configured printer; CreateBarcodePrintDocument throws when that
    ''' printer is not valid, and the shared state is still reset by the Finally block.
    ''' </summary>
    Private Sub PrintBarcodeLabelsDirect(items As List(Of BarcodeLabelPrintItem))
        If items Is Nothing OrElse items.Count = 0 Then Exit Sub

        Using printDoc As PrintDocument = CreateBarcodePrintDocument(items, CompanySettingsHelper.GetPersistedBarcodePrinterName(), True, False)
            Try
                printDoc.Print()
            Finally
                CleanupBarcodePrintDocument(printDoc)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Loads the items, layout mode and field visibility flags into the form fields that
    ''' BarcodeLabelsPrintPage reads, so these settings are fixed for the life of this document.
    ''' When applyConfiguredPrinter is True and a name is given, that printer is selected; if the
    ''' resulting printer settings are invalid the method throws before any handler is attached.
    ''' Margins of 8 are in hundredths of an inch.
    ''' </summary>
    Private Function CreateBarcodePrintDocument(items As List(Of BarcodeLabelPrintItem), printerName As String, Optional applyConfiguredPrinter As Boolean = True, Optional usePreviewPaperSize As Boolean = False) As PrintDocument
        Dim printDoc As New PrintDocument()
        _barcodePrintItems = items
        _barcodePrintIndex = 0
        _barcodeLabelLayoutMode = CompanySettingsHelper.GetPersistedBarcodeLabelLayoutMode(0)
        _showCompany = AppRuntimeSettings.GetBarcodeLabelFieldVisible("CompanyName")
        _showPhone = AppRuntimeSettings.GetBarcodeLabelFieldVisible("Phone")
        _showName = AppRuntimeSettings.GetBarcodeLabelFieldVisible("ProductName")
        _showExpiry = AppRuntimeSettings.GetBarcodeLabelFieldVisible("Expiry")
        _showPrice = AppRuntimeSettings.GetBarcodeLabelFieldVisible("Price")
        _showCode = AppRuntimeSettings.GetBarcodeLabelFieldVisible("Code")

        If applyConfiguredPrinter AndAlso Not String.IsNullOrWhiteSpace(printerName) Then
            printDoc.PrinterSettings.PrinterName = printerName.Trim()
        End If

        ' With a blank configured name this checks the default printer's settings instead.
        If applyConfiguredPrinter AndAlso Not printDoc.PrinterSettings.IsValid Then
            Throw New InvalidOperationException("طابعة الباركود المحددة في الإعدادات غير متاحة حاليًا.")
        End If

        printDoc.DefaultPageSettings.Margins = New Margins(8, 8, 8, 8)
        printDoc.DefaultPageSettings.Landscape = False

        If usePreviewPaperSize Then
            printDoc.DefaultPageSettings.PaperSize = New PaperSize("BarcodePreviewLabel", BarcodePreviewPaperWidth, BarcodePreviewPaperHeight)
        End If

        printDoc.DocumentName = "Barcode Labels"

        AddHandler printDoc.BeginPrint, AddressOf BarcodeLabelsBeginPrint
        AddHandler printDoc.PrintPage, AddressOf BarcodeLabelsPrintPage

        Return printDoc
    End Function

    ''' <summary>
    ''' Detaches the handlers added by CreateBarcodePrintDocument and, even if that throws, replaces
    ''' the item list and resets the index and layout mode so a later document starts clean. The
    ''' visibility flags are left as they are and are reloaded on the next create.
    ''' </summary>
    Private Sub CleanupBarcodePrintDocument(printDoc As PrintDocument)
        Try
            If printDoc IsNot Nothing Then
                RemoveHandler printDoc.BeginPrint, AddressOf BarcodeLabelsBeginPrint
                RemoveHandler printDoc.PrintPage, AddressOf BarcodeLabelsPrintPage
            End If
        Finally
            _barcodePrintItems = New List(Of BarcodeLabelPrintItem)()
            _barcodePrintIndex = 0
            _barcodeLabelLayoutMode = 0
        End Try
    End Sub

    ''' <summary>
    ''' Each print pass starts from the first item, which matters when the preview dialog renders
    ''' the same document more than once, for example when printing from the preview.
    ''' </summary>
    Private Sub BarcodeLabelsBeginPrint(sender As Object, e As PrintEventArgs)
        _barcodePrintIndex = 0
    End Sub

    ''' <summary>
    ''' Chooses the output from the stored barcode print mode after normalization: 0 only shows an
    ''' information message, 2 prints directly, and every other value opens the preview.
    ''' </summary>
    Private Sub ExecuteConfiguredBarcodePrint(items As List(Of BarcodeLabelPrintItem))
        Select Case CompanySettingsHelper.NormalizeSalesPrintMode(CompanySettingsHelper.GetPersistedBarcodePrintMode(1))
            Case 0
                MessageBox.Show("إعداد طباعة الباركود مضبوط على عدم الطباعة.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 2
                PrintBarcodeLabelsDirect(items)
            Case Else
                ShowBarcodeLabelsPreview(items)
        End Select
    End Sub

    ''' <summary>
    ''' Draws as many labels as fit on one page, continuing from _barcodePrintIndex, and sets
    ''' HasMorePages while items remain. Normal mode places labels in a grid whose column count
    ''' depends on the printable width; split mode stacks one centred label per row, each holding
    ''' two items.
    ''' </summary>
    Private Sub BarcodeLabelsPrintPage(sender As Object, e As PrintPageEventArgs)
        e.Graphics.Clear(Color.White)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic

        Dim useSplitLayout As Boolean = CompanySettingsHelper.NormalizeBarcodeLabelLayoutMode(_barcodeLabelLayoutMode) = 1
        Dim availableRect As Rectangle = e.MarginBounds
        Dim labelSpacingX As Integer = If(useSplitLayout, 0, 8)
        Dim labelSpacingY As Integer = If(useSplitLayout, 4, 8)
        Dim columns As Integer
        Dim labelWidth As Integer = 0
        Dim labelHeight As Integer = 0

        ' Falls back to the page bounds less 5 on each side when the margins leave no printable
        ' area.
        If availableRect.Width <= 0 OrElse availableRect.Height <= 0 Then
            availableRect = New Rectangle(e.PageBounds.Left + 5, e.PageBounds.Top + 5, Math.Max(1, e.PageBounds.Width - 10), Math.Max(1, e.PageBounds.Height - 10))
        End If

        ' Column count by printable width: at least 650 gives 4, 420 gives 3, 260 gives 2,
        ' anything less 1. Example: the preview paper width 250 minus margins is 234, so 1 column.
        If useSplitLayout Then
            columns = 1
        ElseIf availableRect.Width >= 650 Then
            columns = 4
        ElseIf availableRect.Width >= 420 Then
            columns = 3
        ElseIf availableRect.Width >= 260 Then
            columns = 2
        Else
            columns = 1
        End If

        ' Reduces the column count until one label is no taller than the printable area, keeping
        ' the 0.68 height-to-width ratio. Example with 834 units of width: 4 columns give
        ' floor((834 - 24) / 4) = 202 wide and round(202 * 0.68) = 137 high. A single column
        ' leaves the loop even if still too tall.
        Do
            If useSplitLayout Then
                labelWidth = Math.Max(62, CInt(Math.Floor(availableRect.Width * 0.91)))
                labelHeight = CInt(Math.Round(labelWidth * 0.95))
                labelHeight = Math.Max(88, labelHeight)
            Else
                labelWidth = CInt(Math.Floor((availableRect.Width - ((columns - 1) * labelSpacingX)) / columns))
                labelWidth = Math.Max(40, labelWidth)
                labelHeight = CInt(Math.Round(labelWidth * 0.68))
                labelHeight = Math.Max(55, labelHeight)
            End If

            If labelHeight <= availableRect.Height OrElse columns = 1 Then Exit Do

            columns -= 1
        Loop

        ' Recomputes the size and clamps it to the printable area, so a label never exceeds one
        ' page. Example on the preview paper: width 234 gives height round(234 * 0.68) = 159,
        ' clamped to the 154 available; in split mode, width floor(234 * 0.91) = 212 gives height
        ' 201, also clamped to 154.
        If useSplitLayout Then
            labelWidth = Math.Min(availableRect.Width, Math.Max(62, CInt(Math.Floor(availableRect.Width * 0.91))))
            labelHeight = Math.Min(availableRect.Height, Math.Max(88, CInt(Math.Round(labelWidth * 0.95))))
        Else
            labelWidth = Math.Min(availableRect.Width, Math.Max(40, CInt(Math.Floor((availableRect.Width - ((columns - 1) * labelSpacingX)) / columns))))
            labelHeight = Math.Min(availableRect.Height, Math.Max(55, CInt(Math.Round(labelWidth * 0.68))))
        End If

        Dim currentTop As Integer = availableRect.Top
        Dim currentLeft As Integer = If(useSplitLayout, availableRect.Left + Math.Max(0, (availableRect.Width - labelWidth) \ 2), availableRect.Left)
        Dim columnCounter As Integer = 0

        ' The index lives in a field so the next page resumes where this one stopped; since a
        ' label is never taller than the printable area, every page places at least one label.
        Do While _barcodePrintIndex < _barcodePrintItems.Count
            If currentTop + labelHeight > availableRect.Bottom Then
                e.HasMorePages = True
                Exit Sub
            End If

            Dim labelRect As New Rectangle(currentLeft, currentTop, labelWidth, labelHeight)

            ' Split mode draws two consecutive items per label and advances by two; a trailing odd
            ' item fills only the upper slot.
            If useSplitLayout Then
                Dim secondItem As BarcodeLabelPrintItem = Nothing

                If _barcodePrintIndex + 1 < _barcodePrintItems.Count Then
                    secondItem = _barcodePrintItems(_barcodePrintIndex + 1)
                End If

                DrawSplitBarcodePairLabel(e.Graphics, labelRect, _barcodePrintItems(_barcodePrintIndex), secondItem)
                _barcodePrintIndex += If(secondItem Is Nothing, 1, 2)
            Else
                DrawBarcodeLabel(e.Graphics, labelRect, _barcodePrintItems(_barcodePrintIndex), False)
                _barcodePrintIndex += 1
            End If

            columnCounter += 1

            ' After the last column, wraps to the next row at the left edge, or centred again in
            ' split mode.
            If columnCounter >= columns Then
                columnCounter = 0
                currentLeft = If(useSplitLayout, availableRect.Left + Math.Max(0, (availableRect.Width - labelWidth) \ 2), availableRect.Left)
                currentTop += labelHeight + labelSpacingY
            Else
                currentLeft += labelWidth + labelSpacingX
            End If
        Loop

        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws a grid-mode label: a company name band at the top, a product name band under it, the
    ''' barcode image in the space left above the footer, a rule line, then the price at the left
    ''' and the product code at the right of the footer. Passing True for isSplitLayout hands off to
    ''' DrawSplitBarcodeItem instead. Expiry and phone are not drawn in this layout, and each other
    ''' part appears only when its visibility flag is set.
    ''' </summary>
    Private Sub DrawBarcodeLabel(graphics As Graphics, labelRect As Rectangle, item As BarcodeLabelPrintItem, isSplitLayout As Boolean)
        If isSplitLayout Then
            DrawSplitBarcodeItem(graphics, labelRect, item)
            Return
        End If

        ' Sizes scale with the label. Example for a 202 by 137 label: padding 6, company band 21,
        ' name band 30, footer 19; the barcode then fills from 61 to 108 below the label top, 47
        ' units high.
        Dim paddingValue As Integer = If(isSplitLayout, Math.Max(2, CInt(labelRect.Width * 0.02)), Math.Max(3, CInt(labelRect.Width * 0.03)))
        Dim titleHeight As Integer = If(isSplitLayout, Math.Max(9, CInt(labelRect.Height * 0.14)), Math.Max(12, CInt(labelRect.Height * 0.15)))
        Dim barcodeHeight As Integer = If(isSplitLayout, Math.Max(10, CInt(labelRect.Height * 0.19)), Math.Max(14, CInt(labelRect.Height * 0.22)))
        Dim footerHeight As Integer = If(isSplitLayout, Math.Max(9, CInt(labelRect.Height * 0.12)), Math.Max(12, CInt(labelRect.Height * 0.14)))
        Dim companyHeaderRect As New Rectangle(labelRect.Left + paddingValue, labelRect.Top + paddingValue, labelRect.Width - (paddingValue * 2), titleHeight)
        Dim nameRect As New Rectangle(labelRect.Left + paddingValue, companyHeaderRect.Bottom + 2, labelRect.Width - (paddingValue * 2), barcodeHeight)
        Dim footerRect As New Rectangle(labelRect.Left + paddingValue, labelRect.Bottom - footerHeight - paddingValue, labelRect.Width - (paddingValue * 2), footerHeight)
        Dim barcodeTop As Integer = nameRect.Bottom + 2
        Dim barcodeBottom As Integer = footerRect.Top - If(isSplitLayout, 2, 4)
        Dim barcodeRect As New Rectangle(labelRect.Left + If(isSplitLayout, paddingValue, paddingValue * 2), barcodeTop, Math.Max(20, labelRect.Width - If(isSplitLayout, paddingValue * 2, paddingValue * 4)), Math.Max(12, barcodeBottom - barcodeTop))
        ' Font sizes follow the label height within fixed bounds; at height 137 they reach the
        ' upper limits of 8, 6.6 and 7 points.
        Dim companyFontSize As Single = If(isSplitLayout, Math.Max(5.0F, Math.Min(6.2F, CSng(labelRect.Height / 12.8))), Math.Max(6.5F, Math.Min(8.0F, CSng(labelRect.Height / 13.0))))
        Dim nameFontSize As Single = If(isSplitLayout, Math.Max(4.2F, Math.Min(5.4F, CSng(labelRect.Height / 15.8))), Math.Max(5.6F, Math.Min(6.6F, CSng(labelRect.Height / 15.5))))
        Dim footerFontSize As Single = If(isSplitLayout, Math.Max(4.5F, Math.Min(5.7F, CSng(labelRect.Height / 14.8))), Math.Max(6.0F, Math.Min(7.0F, CSng(labelRect.Height / 15.0))))

        Using borderPen As New Pen(Color.Black, If(isSplitLayout, 0.8F, 1.0F))
            Using companyFont As New Font("Tahoma", companyFontSize, FontStyle.Bold), nameFont As New Font("Tahoma", nameFontSize, FontStyle.Bold), footerFont As New Font("Tahoma", footerFontSize, FontStyle.Bold)
                Dim centerFormat As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
                Dim topCenterFormat As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near, .Trimming = StringTrimming.EllipsisCharacter}
                Dim leftFormat As New StringFormat() With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
                Dim rightFormat As New StringFormat() With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}

                If _showCompany Then
                    graphics.DrawString(If(item.CompanyName, "").Trim(), companyFont, Brushes.Black, companyHeaderRect, centerFormat)
                End If
                If _showName Then
                    graphics.DrawString(If(item.ProductName, "").Trim(), nameFont, Brushes.Black, nameRect, topCenterFormat)
                End If

                ' The memory stream stays open until the decoded image is disposed, as GDI+ needs
                ' for images loaded from a stream; the image is decoded again for every label
                ' drawn.
                If item.BarcodeImage IsNot Nothing AndAlso item.BarcodeImage.Length > 0 Then
                    Using memoryStream As New MemoryStream(item.BarcodeImage)
                        Using barcodeImage As Image = Image.FromStream(memoryStream)
                            graphics.DrawImage(barcodeImage, barcodeRect)
                        End Using
                    End Using
                End If

                ' The footer rule is drawn only when something is printed in the footer.
                If Not isSplitLayout AndAlso (_showPrice OrElse _showCode) Then graphics.DrawLine(borderPen, footerRect.Left, footerRect.Top - 2, footerRect.Right, footerRect.Top - 2)
                If _showPrice Then
                    ' Price uses at most two decimals, so 12.50 prints as 12.5 and 12.00 as 12,
                    ' within the left half of the footer.
                    graphics.DrawString(item.SellingPrice.ToString("0.##"), footerFont, Brushes.Black, New RectangleF(footerRect.Left, footerRect.Top, CSng(footerRect.Width \ 2), footerRect.Height), leftFormat)
                End If
                If _showCode Then
                    graphics.DrawString(If(item.ProductCode, "").Trim(), footerFont, Brushes.Black, New RectangleF(footerRect.Left, footerRect.Top, footerRect.Width, footerRect.Height), rightFormat)
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Splits one label into an upper and a lower slot with 14 units between them. Example: a
    ''' 154-high label gives slots (154 - 14) \ 2 = 70 high at offsets 0 and 84. The 32 minimum can
    ''' make the slots reach past the label on very short paper.
    ''' </summary>
    Private Sub DrawSplitBarcodePairLabel(graphics As Graphics, labelRect As Rectangle, firstItem As BarcodeLabelPrintItem, secondItem As BarcodeLabelPrintItem)
        Dim spacingHeight As Integer = 14
        Dim slotHeight As Integer = Math.Max(32, (labelRect.Height - spacingHeight) \ 2)
        Dim firstRect As New Rectangle(labelRect.Left, labelRect.Top, labelRect.Width, slotHeight)
        Dim secondRect As New Rectangle(labelRect.Left, firstRect.Bottom + spacingHeight, labelRect.Width, slotHeight)

        DrawSplitBarcodeItem(graphics, firstRect, firstItem)

        If secondItem IsNot Nothing Then
            DrawSplitBarcodeItem(graphics, secondRect, secondItem)
        End If
    End Sub

    ''' <summary>
    ''' Draws one item in a split slot, top to bottom: a header with the phone on the left and the
    ''' company name on the right, the barcode image almost edge to edge, the product name, and a
    ''' footer with price, expiry and code in 32, 36 and 32 percent columns. If the stacked parts
    ''' run past the bottom padding, the barcode is shortened, to no less than 12, and the name and
    ''' footer move up.
    ''' </summary>
    Private Sub DrawSplitBarcodeItem(graphics As Graphics, labelRect As Rectangle, item As BarcodeLabelPrintItem)
        Dim paddingValue As Integer = Math.Max(2, CInt(labelRect.Width * 0.012))
        Dim headerExtraTop As Integer = 3
        Dim headerBottomGap As Integer = 2
        Dim nameGap As Integer = 1
        Dim footerGap As Integer = 0
        ' Example for a 212 by 70 slot: padding 3, header 15, name 9, footer 10, barcode max(14,
        ' 13) = 14. The footer ends 52 below the top, inside the limit of 67, so no shrinking
        ' happens.
        Dim headerHeight As Integer = Math.Max(10, CInt(labelRect.Height * 0.22))
        Dim nameHeight As Integer = Math.Max(8, CInt(labelRect.Height * 0.13))
        Dim footerHeight As Integer = Math.Max(8, CInt(labelRect.Height * 0.15))
        Dim barcodeHeight As Integer = Math.Max(14, CInt(labelRect.Height * 0.18))
        Dim contentWidth As Integer = labelRect.Width - (paddingValue * 2)
        ' headerExtraTop pulls the header up toward the slot edge; with padding 3 the header
        ' starts 1 unit down.
        Dim headerRect As New Rectangle(labelRect.Left + paddingValue, labelRect.Top + Math.Max(1, paddingValue - headerExtraTop), contentWidth, headerHeight)
        Dim barcodeSideInset As Integer = Math.Max(1, CInt(labelRect.Width * 0.008))
        Dim barcodeRect As New Rectangle(labelRect.Left + barcodeSideInset, headerRect.Bottom + headerBottomGap, Math.Max(18, labelRect.Width - (barcodeSideInset * 2)), barcodeHeight)
        Dim nameRect As New Rectangle(labelRect.Left + paddingValue, barcodeRect.Bottom + nameGap, contentWidth, nameHeight)
        Dim footerRect As New Rectangle(labelRect.Left + paddingValue, nameRect.Bottom + footerGap, contentWidth, footerHeight)

        If footerRect.Bottom > labelRect.Bottom - paddingValue Then
            Dim overflow As Integer = footerRect.Bottom - (labelRect.Bottom - paddingValue)
            barcodeRect.Height = Math.Max(12, barcodeRect.Height - overflow)
            nameRect.Y = barcodeRect.Bottom + nameGap
            footerRect.Y = nameRect.Bottom + footerGap
        End If

        Dim headerFontSize As Single = Math.Max(5.6F, Math.Min(6.8F, CSng(labelRect.Height / 7.5F)))
        Dim nameFontSize As Single = Math.Max(4.7F, Math.Min(5.7F, CSng(labelRect.Height / 8.8F)))
        Dim priceFontSize As Single = Math.Max(4.8F, Math.Min(5.8F, CSng(labelRect.Height / 8.5F)))

        Using headerFont As New Font("Tahoma", headerFontSize, FontStyle.Bold), nameFont As New Font("Tahoma", nameFontSize, FontStyle.Bold), priceFont As New Font("Tahoma", priceFontSize, FontStyle.Bold), phoneFont As New Font("Tahoma", Math.Max(4.2F, headerFontSize * 0.7F), FontStyle.Bold)
            Dim centerFormat As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            Dim topCenterFormat As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near, .Trimming = StringTrimming.EllipsisCharacter}
            Dim leftFormat As New StringFormat() With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            Dim rightFormat As New StringFormat() With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            ' companyWidth is the width of the phone column on the left, and the company name
            ' takes the rest. It is 43 percent of the header when the company is shown, the whole
            ' header when it is not, and 0 when there is no phone to show. Example: header width
            ' 206 gives a phone column of 89 and a company column of 117.
            Dim companyWidth As Integer = If(_showCompany, CInt(headerRect.Width * 0.43), headerRect.Width)

            If String.IsNullOrWhiteSpace(item.CompanyPhone) OrElse Not _showPhone Then
                companyWidth = 0
            End If

            Dim companyRect As New Rectangle(headerRect.Left + companyWidth, headerRect.Top, headerRect.Width - companyWidth, headerRect.Height)

            If _showCompany Then
                graphics.DrawString(If(item.CompanyName, "").Trim(), headerFont, Brushes.Black, companyRect, centerFormat)
            End If
            If companyWidth > 0 Then
                graphics.DrawString(item.CompanyPhone.Trim(), phoneFont, Brushes.Black, New Rectangle(headerRect.Left, headerRect.Top, companyWidth, headerRect.Height), centerFormat)
            End If

            If item.BarcodeImage IsNot Nothing AndAlso item.BarcodeImage.Length > 0 Then
                Using memoryStream As New MemoryStream(item.BarcodeImage)
                    Using barcodeImage As Image = Image.FromStream(memoryStream)
                        graphics.DrawImage(barcodeImage, barcodeRect)
                    End Using
                End Using
            End If

            If _showName Then
                graphics.DrawString(If(item.ProductName, "").Trim(), nameFont, Brushes.Black, nameRect, topCenterFormat)
            End If
            If _showPrice Then
                ' Price is prefixed with L.E and formatted with at most two decimals.
                graphics.DrawString("L.E " & item.SellingPrice.ToString("0.##"), priceFont, Brushes.Black, New RectangleF(footerRect.Left, footerRect.Top, CSng(footerRect.Width * 0.32), footerRect.Height), leftFormat)
            End If
            If _showExpiry Then
                graphics.DrawString(If(item.ExpiryDateText, ""), priceFont, Brushes.Black, New RectangleF(footerRect.Left + CSng(footerRect.Width * 0.32), footerRect.Top, CSng(footerRect.Width * 0.36), footerRect.Height), centerFormat)
            End If
            If _showCode Then
                graphics.DrawString(If(item.ProductCode, "").Trim(), priceFont, Brushes.Black, New RectangleF(footerRect.Left + CSng(footerRect.Width * 0.68), footerRect.Top, CSng(footerRect.Width * 0.32), footerRect.Height), rightFormat)
            End If
        End Using
    End Sub

    Private Function GetBarcodeLabelStockQuery(cn As SqlConnection) As String
        Dim largeFactorSql As String = ProductUnitHelper.BuildLargeUnitFactorSql(cn, "p")

        ' NULLIF on the factor makes a zero factor give a NULL quantity, which the outer Qty > 0
        ' filter drops. The ProductBarcode condition can only be true when OBJECT_ID finds that
        ' table. STUFF removes the leading pipe from the FOR XML concatenation. Exact barcode
        ' matches sort first and exact code matches second, which is what lets the one-row scan
        ' lookup pick the best match.
        Return "WITH StockRows AS" & vbCrLf &
               "(" & vbCrLf &
               "    SELECT p.PID AS ProductID," & vbCrLf &
               "        RTRIM(ISNULL(p.ProductCode,'')) AS ProductCode," & vbCrLf &
               "        RTRIM(ISNULL(p.ProductName,'')) AS ProductName," & vbCrLf &
               "        RTRIM(ISNULL(c.CategoryName, ISNULL(s.Category,''))) AS CategoryName," & vbCrLf &
               "        COALESCE(NULLIF(RTRIM(p.Barcode),''), MIN(NULLIF(RTRIM(sm.Barcode),'')), RTRIM(p.ProductCode)) AS Barcode," & vbCrLf &
               "        CAST(ISNULL(SUM(sm.SignedQty),0) / NULLIF(MAX(" & largeFactorSql & "), 0) AS DECIMAL(18,4)) AS Qty," & vbCrLf &
               "        p.SellingPrice" & vbCrLf &
               "    FROM Product p" & vbCrLf &
               "    INNER JOIN SubCategory s ON p.SubCategoryID = s.ID" & vbCrLf &
               "    LEFT JOIN Category c ON c.CategoryID = s.CategoryID" & vbCrLf &
               "    INNER JOIN StockMovement sm ON sm.ProductID = p.PID" & vbCrLf &
               "    WHERE (@ExactLookup='' OR p.ProductCode=@ExactLookup OR p.Barcode=@ExactLookup" & vbCrLf &
               "           OR EXISTS (SELECT 1 FROM StockMovement scan WHERE scan.ProductID=p.PID AND RTRIM(scan.Barcode)=@ExactLookup)" & vbCrLf &
               "           OR (OBJECT_ID(N'dbo.ProductBarcode', N'U') IS NOT NULL AND EXISTS (SELECT 1 FROM dbo.ProductBarcode pb WHERE pb.ProductID=p.PID AND pb.Barcode=@ExactLookup)))" & vbCrLf &
               "      AND (@ProductName='' OR p.ProductName LIKE @ProductNameLike)" & vbCrLf &
               "      AND (@CategoryID=0 OR s.CategoryID=@CategoryID)" & vbCrLf &
               "    GROUP BY p.PID, p.ProductCode, p.ProductName, c.CategoryName, s.Category, p.Barcode, p.SellingPrice" & vbCrLf &
               ")" & vbCrLf &
               "SELECT TOP (@MaxRows) ProductCode, ProductName, CategoryName, Barcode, Qty, SellingPrice," & vbCrLf &
               "    ISNULL(STUFF((SELECT '|' + LTRIM(RTRIM(ISNULL(exp.ExpiryDate,'')))" & vbCrLf &
               "        FROM StockMovement exp" & vbCrLf &
               "        WHERE exp.ProductID = StockRows.ProductID" & vbCrLf &
               "          AND LTRIM(RTRIM(ISNULL(exp.ExpiryDate,''))) <> ''" & vbCrLf &
               "        GROUP BY LTRIM(RTRIM(ISNULL(exp.ExpiryDate,'')))" & vbCrLf &
               "        HAVING SUM(exp.SignedQty) > 0" & vbCrLf &
               "        FOR XML PATH(''), TYPE).value('.', 'nvarchar(max)'), 1, 1, ''), '') AS ExpiryDates" & vbCrLf &
               "FROM StockRows" & vbCrLf &
               "WHERE Qty > 0 AND Barcode <> ''" & vbCrLf &
               "ORDER BY CASE WHEN Barcode=@ExactLookup THEN 0 WHEN ProductCode=@ExactLookup THEN 1 ELSE 2 END," & vbCrLf &
               "         ProductName, ProductCode"
    End Function

    ''' <summary>
    ''' Normalizes an expiry in any of the listed forms to MM/yyyy using the invariant culture; full
    ''' dates, day-first or year-first, keep only month and year. Null, blank or unmatched text
    ''' returns empty, which callers treat as no expiry.
    ''' </summary>
    Private Function FormatBarcodeExpiry(value As String) As String
        Dim expiryDate As Date

        If Date.TryParseExact((If(value, "")).Trim(), New String() {"MM/yyyy", "M/yyyy", "MM-yyyy", "M-yyyy", "yyyy-MM-dd", "dd/MM/yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, expiryDate) Then
            Return expiryDate.ToString("MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Reads the phone of the first Company row; any error gives empty text, which hides the phone
    ''' column on split labels.
    ''' </summary>
    Private Function GetCompanyPhone() As String
        Try
            Using con As New SqlConnection(cs)
                con.Open()

                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(ContactNo,'')) FROM Company", con)
                    Return Convert.ToString(cmd.ExecuteScalar()).Trim()
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the company name from the first Company row; a null result or any error gives empty
    ''' text.
    ''' </summary>
    Private Function GetCompanyName() As String
        Try
            Using con As New SqlConnection(cs)
                con.Open()

                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(CompanyName,'')) FROM Company", con)
                    Dim value As Object = cmd.ExecuteScalar()

                    If value Is Nothing OrElse value Is DBNull.Value Then Return ""
                    Return value.ToString().Trim()
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Replaces the list with the query rows. Both inline editors are closed first because their
    ''' rows are about to disappear, and the select-all box is cleared under isBulkChecking so its
    ''' handler leaves the items alone. Each row's default copies are the large-unit quantity
    ''' rounded up, and the price goes into Tag as text for BuildBarcodeLabelPrintItems.
    ''' </summary>
    Private Sub BindBarcodeItems(itemsTable As DataTable, Optional checkAll As Boolean = False)
        HideExpiryEditor()
        HideInlineCopiesEditor()
        isBulkChecking = True
        chckboxallitems.Checked = False
        isBulkChecking = False
        listView1.Items.Clear()

        For Each row As DataRow In itemsTable.Rows
            Dim qty As Decimal = Convert.ToDecimal(row("Qty"))
            Dim lstItem As New ListViewItem(row("ProductCode").ToString().Trim())
            lstItem.SubItems.Add(row("ProductName").ToString().Trim())
            lstItem.SubItems.Add(row("CategoryName").ToString().Trim())
            lstItem.SubItems.Add(row("Barcode").ToString().Trim())
            lstItem.SubItems.Add(qty.ToString("0.##"))
            lstItem.SubItems.Add(GetLargeUnitLabelCopies(qty).ToString())
            SetBarcodeExpiryOptions(lstItem, row("ExpiryDates").ToString())
            lstItem.Tag = Convert.ToDecimal(row("SellingPrice")).ToString("0.##")
            lstItem.Checked = checkAll
            listView1.Items.Add(lstItem)
        Next
    End Sub

    Private Sub LoadBarcodeItems(Optional productNameFilter As String = "", Optional categoryId As Integer = 0, Optional maxRows As Integer = 500, Optional checkAll As Boolean = False)
        Try
            Using con As New SqlConnection(cs)
                con.Open()

                Using cmd As New SqlCommand(GetBarcodeLabelStockQuery(con), con)
                    cmd.Parameters.AddWithValue("@MaxRows", Math.Max(1, maxRows))
                    cmd.Parameters.AddWithValue("@ExactLookup", "")
                    cmd.Parameters.AddWithValue("@ProductName", If(productNameFilter, "").Trim())
                    cmd.Parameters.AddWithValue("@ProductNameLike", ProductSearchHelper.BuildProductSearchPattern(If(productNameFilter, "").Trim(), True))
                    cmd.Parameters.AddWithValue("@CategoryID", Math.Max(0, categoryId))

                    Dim dt As New DataTable()

                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using

                    BindBarcodeItems(dt, checkAll)
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Finds an existing row with the same product code and barcode, ignoring case and surrounding
    ''' spaces, so a repeated scan reuses the row and keeps its edited copies and expiry.
    ''' </summary>
    Private Function FindBarcodeListItem(productCode As String, barcode As String) As ListViewItem
        For Each item As ListViewItem In listView1.Items
            If String.Equals(item.Text.Trim(), (productCode & "").Trim(), StringComparison.OrdinalIgnoreCase) AndAlso
               item.SubItems.Count > BarcodeColumnIndex AndAlso
               String.Equals(item.SubItems(BarcodeColumnIndex).Text.Trim(), (barcode & "").Trim(), StringComparison.OrdinalIgnoreCase) Then
                Return item
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up one product by exact code or barcode and adds it to the list if not already there.
    ''' The found row is checked, selected, focused and scrolled into view, and the copies editor
    ''' opens on it once the current input has been processed, through BeginInvoke. Returns False
    ''' for blank input, no match (with a warning) or a database error, and True otherwise.
    ''' </summary>
    Private Function AddScannedBarcodeItem(scanCode As String) As Boolean
        Dim lookupValue As String = (scanCode & "").Trim()

        If lookupValue = "" Then Return False

        Try
            Using con As New SqlConnection(cs)
                con.Open()

                Using cmd As New SqlCommand(GetBarcodeLabelStockQuery(con), con)
                    cmd.Parameters.AddWithValue("@MaxRows", 1)
                    cmd.Parameters.AddWithValue("@ExactLookup", lookupValue)
                    cmd.Parameters.AddWithValue("@ProductName", "")
                    ' With @ProductName empty the name filter is already off; this pattern only
                    ' fills the parameter.
                    cmd.Parameters.AddWithValue("@ProductNameLike", "%%")
                    cmd.Parameters.AddWithValue("@CategoryID", 0)

                    Using dataReader As SqlDataReader = cmd.ExecuteReader()
                        If Not dataReader.Read() Then
                            MessageBox.Show("الصنف غير موجود أو ليس له رصيد متاح.", "طباعة الباركود", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If

                        Dim productCode As String = dataReader("ProductCode").ToString().Trim()
                        Dim barcodeValue As String = dataReader("Barcode").ToString().Trim()
                        Dim lstItem As ListViewItem = FindBarcodeListItem(productCode, barcodeValue)

                        If lstItem Is Nothing Then
                            Dim qty As Decimal = Convert.ToDecimal(dataReader("Qty"))
                            lstItem = New ListViewItem(productCode)
                            lstItem.SubItems.Add(dataReader("ProductName").ToString().Trim())
                            lstItem.SubItems.Add(dataReader("CategoryName").ToString().Trim())
                            lstItem.SubItems.Add(barcodeValue)
                            lstItem.SubItems.Add(qty.ToString("0.##"))
                            lstItem.SubItems.Add(GetLargeUnitLabelCopies(qty).ToString())
                            SetBarcodeExpiryOptions(lstItem, dataReader("ExpiryDates").ToString())
                            lstItem.Tag = Convert.ToDecimal(dataReader("SellingPrice")).ToString("0.##")
                            listView1.Items.Add(lstItem)
                        End If

                        lstItem.Checked = True
                        lstItem.Selected = True
                        lstItem.Focused = True
                        lstItem.EnsureVisible()
                        txtNoOfCopies.Text = GetItemCopies(lstItem).ToString()
                        BeginInvoke(New Action(Sub() BeginInlineCopiesEdit(lstItem)))
                        Return True
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clears all capture state together so a partial buffer never carries into the next code.
    ''' </summary>
    Private Sub ResetScannerCapture()
        _scannerBuffer = ""
        _scannerLastCharAt = DateTime.MinValue
        _scannerSourceControl = Nothing
        _scannerDetected = False
    End Sub

    ''' <summary>
    ''' Characters that may be part of a scanned code; any other character ends the capture.
    ''' </summary>
    Private Function IsScannerFriendlyChar(ch As Char) As Boolean
        Return Char.IsLetterOrDigit(ch) OrElse ch = "-"c OrElse ch = "_"c OrElse ch = "/"c OrElse ch = "."c
    End Function

    ''' <summary>
    ''' Identifies which control a keystroke went to, so a burst of characters split across controls
    ''' is not joined into one code.
    ''' </summary>
    Private Function GetScannerSourceControl() As Control
        If _copiesInlineEditor IsNot Nothing AndAlso _copiesInlineEditor.Focused Then Return _copiesInlineEditor
        If txtProductCode.Focused Then Return txtProductCode
        If txtProductName.Focused Then Return txtProductName
        If txtNoOfCopies.Focused Then Return txtNoOfCopies
        Return Me.ActiveControl
    End Function

    ''' <summary>
    ''' Removes characters of the scanned code that reached the text box before scanning was
    ''' detected. The first fast character is never swallowed, so the box usually ends with the
    ''' start of the code. Example: scanning ABC123 into an empty box leaves A; the whole code is
    ''' not a suffix, but the overlap of 1 matches A, so the box becomes empty. Only the overlap
    ''' equal to the shorter of the two lengths is tried.
    ''' </summary>
    Private Sub RemoveScannerResidualText(scanCode As String)
        Dim textBoxBase As TextBoxBase = TryCast(_scannerSourceControl, TextBoxBase)
        Dim currentText As String

        If textBoxBase Is Nothing Then Exit Sub

        currentText = textBoxBase.Text

        If currentText.EndsWith(scanCode, StringComparison.OrdinalIgnoreCase) Then
            textBoxBase.Text = currentText.Substring(0, currentText.Length - scanCode.Length)
            Exit Sub
        End If

        Dim overlapCount As Integer = Math.Min(currentText.Length, scanCode.Length)

        If overlapCount > 0 AndAlso currentText.EndsWith(scanCode.Substring(0, overlapCount), StringComparison.OrdinalIgnoreCase) Then
            textBoxBase.Text = currentText.Substring(0, currentText.Length - overlapCount)
        End If
    End Sub

    ''' <summary>
    ''' Runs on Enter. If the recent characters did not arrive fast enough to count as a scan, or
    ''' the code is shorter than 3 characters, capture is reset and Enter is left to normal
    ''' handling. Otherwise the stray text is removed, capture is reset and the code is looked up;
    ''' the result tells whether the lookup found an item.
    ''' </summary>
    Private Function HandlePendingScannerEnter() As Boolean
        If Not _scannerDetected Then
            ResetScannerCapture()
            Return False
        End If

        Dim scanCode As String = _scannerBuffer.Trim()

        If scanCode.Length < ScannerMinCodeLength Then
            ResetScannerCapture()
            Return False
        End If

        RemoveScannerResidualText(scanCode)
        ResetScannerCapture()
        Return AddScannedBarcodeItem(scanCode)
    End Function

    ''' <summary>
    ''' Enter is checked here, before the focused control handles it, so a scan ending in Enter is
    ''' consumed when the lookup succeeds. When this returns False, Enter goes on to the focused
    ''' control, for example to txtProductCode_KeyDown.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If (keyData And Keys.KeyCode) = Keys.Enter AndAlso HandlePendingScannerEnter() Then
            Return True
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Form-level scanner detection; it sees keystrokes typed into child controls only when the
    ''' form's key preview is on. A new buffer starts when it is empty, when more than 120 ms have
    ''' passed, or when focus moved to another control. The second character within the threshold
    ''' marks the input as a scan, and from then on characters are marked handled so they do not
    ''' reach the text box. Backspace neither adds to nor resets the capture.
    ''' </summary>
    Private Sub frmBarcodeLabelPrinting_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        Dim now As DateTime
        Dim deltaMs As Double
        Dim sourceControl As Control
        Dim sameSource As Boolean

        If Not IsScannerFriendlyChar(e.KeyChar) Then
            If e.KeyChar <> ChrW(Keys.Back) Then ResetScannerCapture()
            Return
        End If

        now = DateTime.Now
        ' The very first character counts as 0 ms since nothing came before it.
        deltaMs = If(_scannerLastCharAt = DateTime.MinValue, 0, (now - _scannerLastCharAt).TotalMilliseconds)
        sourceControl = GetScannerSourceControl()
        sameSource = (_scannerSourceControl Is Nothing OrElse _scannerSourceControl Is sourceControl)

        If _scannerBuffer = "" OrElse deltaMs > ScannerCharThresholdMs OrElse Not sameSource Then
            _scannerBuffer = e.KeyChar.ToString()
            _scannerSourceControl = sourceControl
            _scannerDetected = False
        Else
            _scannerBuffer &= e.KeyChar
            If deltaMs <= ScannerCharThresholdMs Then _scannerDetected = True
        End If

        _scannerLastCharAt = now

        If _scannerDetected Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Loads all stocked products, up to 500 rows, unchecked.
    ''' </summary>
    Public Sub GetData()
        LoadBarcodeItems()
    End Sub

    ''' <summary>
    ''' Commits a pending inline copies edit first, so a typed value counts and an invalid one stops
    ''' printing. The wait cursor is restored later by Timer1, which also covers the early exits
    ''' below. Any error from building or printing, such as an unavailable printer, is shown in a
    ''' message box.
    ''' </summary>
    Private Sub btnGenerateBarcode_Click(sender As Object, e As EventArgs) Handles btnGenerateBarcode.Click
        If listView1.Items.Count = 0 Then
            MessageBox.Show("لا يوجد أصناف لعمل باركود ",
                            "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Try
            If Not TryCommitInlineCopiesEdit() Then Exit Sub

            If listView1.CheckedItems.Count = 0 Then
                MessageBox.Show("الرجاء اختيار صنف واحد على الأقل.",
                                "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor
            Me.Timer1.Enabled = True
            Dim items As List(Of BarcodeLabelPrintItem) = BuildBarcodeLabelPrintItems(0)

            ' No items means every checked row had zero copies or no printable code.
            If items.Count = 0 Then
                MessageBox.Show("كل الأصناف المحددة عدد نسخها صفر. عدّل عدد النسخ أولاً.",
                                "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ExecuteConfiguredBarcodePrint(items)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the search fields and the list and reloads the categories, which also resets the
    ''' category filter to all.
    ''' </summary>
    Public Sub Reset()
        HideInlineCopiesEditor()
        FillCategoryChoices()
        txtProductName.Text = ""
        txtNoOfCopies.Text = ""
        txtProductCode.Text = ""
        listView1.Items.Clear()
    End Sub
    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Reset()
    End Sub
    ''' <summary>
    ''' Categories are loaded here only when the combo is still empty.
    ''' </summary>
    Private Sub frmBarcodeLabelPrinting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        listView1.Items.Clear()
        If cmbCategory.Items.Count = 0 Then FillCategoryChoices()
    End Sub

    ''' <summary>
    ''' Runs on Shown so the form's size and screen are known before it is fitted.
    ''' </summary>
    Private Sub frmBarcodeLabelPrinting_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        FitFormToContent()
        txtProductCode.Focus()
    End Sub

    Private Class CategoryChoice
        Public Property ID As Integer
        Public Property Name As String = ""

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' Fills the category combo with the all entry first, then the non-blank category names in name
    ''' order. On a database error the message is shown and the combo still gets the all entry, so
    ''' selecting index 0 always works.
    ''' </summary>
    Private Sub FillCategoryChoices()
        Dim categories As New List(Of CategoryChoice) From {New CategoryChoice With {.ID = 0, .Name = "الكل"}}

        Try
            Using conn As New SqlConnection(cs)
                conn.Open()

                Using cmd As New SqlCommand("SELECT CategoryID, LTRIM(RTRIM(CategoryName)) FROM Category WHERE LTRIM(RTRIM(ISNULL(CategoryName,''))) <> '' ORDER BY LTRIM(RTRIM(CategoryName))", conn)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            categories.Add(New CategoryChoice With {
                                .ID = Convert.ToInt32(reader(0)),
                                .Name = reader(1).ToString()
                            })
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        cmbCategory.Items.Clear()
        cmbCategory.Items.AddRange(categories.ToArray())
        cmbCategory.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Returns 0, meaning no category filter, when nothing usable is selected.
    ''' </summary>
    Private Function GetSelectedCategoryFilterId() As Integer
        Dim selectedCategory As CategoryChoice = TryCast(cmbCategory.SelectedItem, CategoryChoice)

        If selectedCategory Is Nothing Then Return 0
        Return selectedCategory.ID
    End Function

    ''' <summary>
    ''' With no name and no category the list is just cleared instead of loading every product;
    ''' otherwise up to 200 matches are loaded.
    ''' </summary>
    Private Sub SearchByNameAndCategory()
        Dim categoryId As Integer = GetSelectedCategoryFilterId()

        If txtProductName.Text.Trim() = "" AndAlso categoryId = 0 Then
            HideInlineCopiesEditor()
            listView1.Items.Clear()
            Exit Sub
        End If

        LoadBarcodeItems(txtProductName.Text.Trim(), categoryId, 200)
    End Sub

    Private Sub txtProductName_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductName.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub

        ' Suppressing the key press keeps Enter from going further as a character once the search
        ' runs.
        e.SuppressKeyPress = True

        SearchByNameAndCategory()
    End Sub

    Private Sub cmbCategory_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbCategory.SelectionChangeCommitted
        SearchByNameAndCategory()
    End Sub

    ''' <summary>
    ''' Widens the client area to fit both group boxes plus 16 pixels, but never beyond the screen's
    ''' working area minus the window border, and moves the form left if its right edge would leave
    ''' the screen. The list view is then stretched to 12 pixels from the right edge and its fill
    ''' column resized.
    ''' </summary>
    Private Sub FitFormToContent()
        Dim requiredClientWidth As Integer = Math.Max(GroupBox1.Right, GroupBox2.Right) + 16
        Dim workingArea As Rectangle = Screen.FromControl(Me).WorkingArea
        Dim maxClientWidth As Integer = workingArea.Width - (Me.Width - Me.ClientSize.Width)

        If Me.ClientSize.Width < requiredClientWidth Then
            Me.ClientSize = New Size(Math.Min(requiredClientWidth, maxClientWidth), Me.ClientSize.Height)

            If Me.Right > workingArea.Right Then
                Me.Left = Math.Max(workingArea.Left, workingArea.Right - Me.Width)
            End If
        End If

        listView1.Width = Me.ClientSize.Width - listView1.Left - 12
        FitListColumns()
    End Sub

    ''' <summary>
    ''' Gives columnHeader3 whatever width the other columns leave, minus 4 pixels, with a floor of
    ''' 120. Example: a client width of 800 and other columns totalling 500 give 296.
    ''' </summary>
    Private Sub FitListColumns()
        Dim totalTop As Integer
        Dim fillWidth As Integer
        Dim columnWidth As Integer = 0

        If listView1.Columns.Count = 0 Then Exit Sub

        totalTop = 4

        For Each column As ColumnHeader In listView1.Columns
            If column Is columnHeader3 Then Continue For
            columnWidth += column.Width
        Next

        fillWidth = listView1.ClientSize.Width - totalTop

        columnHeader3.Width = Math.Max(120, fillWidth - columnWidth)
    End Sub

    Private Sub listView1_Resize(sender As Object, e As EventArgs) Handles listView1.Resize
        FitListColumns()
    End Sub

    ''' <summary>
    ''' Typed or pasted codes go through the same exact lookup as scans; the box is cleared on
    ''' success and its text selected on failure for retyping.
    ''' </summary>
    Private Sub txtProductCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductCode.KeyDown
        Dim txt As String

        If e.KeyCode <> Keys.Enter Then Exit Sub

        e.SuppressKeyPress = True

        txt = txtProductCode.Text.Trim()

        If txt = "" Then Exit Sub

        If AddScannedBarcodeItem(txt) Then
            txtProductCode.Text = ""
        Else
            txtProductCode.SelectAll()
        End If
    End Sub
    ''' <summary>
    ''' Only digits and Backspace are accepted, so negative or fractional counts cannot be typed.
    ''' </summary>
    Private Sub txtNoOfCopies_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNoOfCopies.KeyPress
        If ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And (e.KeyChar <> ChrW(Keys.Back)) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Enter applies the count to the selected rows, or to the checked rows when none are selected.
    ''' Blank or invalid text warns and keeps focus in the box; the key press is suppressed only
    ''' after a successful apply.
    ''' </summary>
    Private Sub txtNoOfCopies_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNoOfCopies.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub

        Dim rawValue As String = txtNoOfCopies.Text.Trim()
        Dim copies As Integer = 0

        If Not Integer.TryParse(rawValue, copies) OrElse copies < 0 Then
            MessageBox.Show("الرجاء إدخال عدد نسخ صحيح.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNoOfCopies.Focus()
            txtNoOfCopies.SelectAll()
            Exit Sub
        End If

        ApplyCopiesToTargetItems(copies)
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>
    ''' Enter commits with blank text not allowed; if the commit fails, the key is left unsuppressed
    ''' and the editor stays open. Escape discards the typed value.
    ''' </summary>
    Private Sub CopiesInlineEditor_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If TryCommitInlineCopiesEdit(False) Then
                e.SuppressKeyPress = True
            End If
        ElseIf e.KeyCode = Keys.Escape Then
            HideInlineCopiesEditor()
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Leaving the editor commits it, and blank text here counts as a cancel.
    ''' </summary>
    Private Sub CopiesInlineEditor_Leave(sender As Object, e As EventArgs)
        TryCommitInlineCopiesEdit()
    End Sub

    ''' <summary>
    ''' One-shot timer that restores the normal cursor after a print request.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.Cursor = Cursors.Default
        Me.Timer1.Enabled = False
    End Sub
    ''' <summary>
    ''' Guards the two checkbox handlers against each other: while True, neither reacts to changes
    ''' the other makes.
    ''' </summary>
    Private isBulkChecking As Boolean = False

    ''' <summary>
    ''' Applies the select-all state to every row; the guard stops listView1_ItemChecked from
    ''' rescanning the list once per row.
    ''' </summary>
    Private Sub chckboxallitems_CheckedChanged(sender As Object, e As EventArgs) Handles chckboxallitems.CheckedChanged
        If isBulkChecking Then Exit Sub
        If listView1.Items.Count = 0 Then Exit Sub

        isBulkChecking = True

        For Each item As ListViewItem In listView1.Items
            item.Checked = chckboxallitems.Checked
        Next

        isBulkChecking = False
    End Sub

    ''' <summary>
    ''' Keeps the select-all box in step, checked only when every row is checked; setting it under
    ''' the guard avoids checking or unchecking all rows again.
    ''' </summary>
    Private Sub listView1_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles listView1.ItemChecked
        If isBulkChecking Then Exit Sub
        If listView1.Items.Count = 0 Then Exit Sub

        Dim allChecked As Boolean = True

        For Each item As ListViewItem In listView1.Items
            If Not item.Checked Then
                allChecked = False
                Exit For
            End If
        Next

        isBulkChecking = True
        chckboxallitems.Checked = allChecked
        isBulkChecking = False
    End Sub

    ''' <summary>
    ''' Double-clicking the expiry column is left to the expiry combo opened on mouse-up; anywhere
    ''' else it edits the copies of the first selected row.
    ''' </summary>
    Private Sub listView1_DoubleClick(sender As Object, e As EventArgs) Handles listView1.DoubleClick
        Dim hitInfo As ListViewHitTestInfo = listView1.HitTest(listView1.PointToClient(Cursor.Position))

        If hitInfo.Item IsNot Nothing AndAlso hitInfo.SubItem IsNot Nothing AndAlso hitInfo.Item.SubItems.IndexOf(hitInfo.SubItem) = ExpiryColumnIndex Then Exit Sub
        If listView1.SelectedItems.Count = 0 Then Exit Sub

        BeginInlineCopiesEdit(listView1.SelectedItems(0))
    End Sub

    ''' <summary>
    ''' Mirrors the first selected row's copies in txtNoOfCopies.
    ''' </summary>
    Private Sub listView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listView1.SelectedIndexChanged
        If listView1.SelectedItems.Count = 0 Then Exit Sub

        txtNoOfCopies.Text = GetItemCopies(listView1.SelectedItems(0)).ToString()
    End Sub

    ''' <summary>
    ''' Loads the full stock list through GetData.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        GetData()
    End Sub


End Class
