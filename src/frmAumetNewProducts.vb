' Lists catalog products first seen after the initial download window and within a chosen period,
' skipping ids in the linked set, and lets the user pull distributor offers for them. The
' constructor derives that baseline window from the earliest FirstSeen, builds the toolbar and
' grid, and leaves the first fill to the Shown event. FillGrid filters and rebuilds the rows,
' indexes them in rowById, then replays cached offers or errors through ShowOffers so a refilter
' never refetches. offersByProduct and offerErrors are the shared per-id cache, and a non-Nothing
' cts is read as a fetch in progress by the button, double-click and auto-fetch paths.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Threading
Imports ClosedXML.Excel

Partial Public Class frmAumetNewProducts

    ''' <summary>
    ''' FillGrid starts a fetch by itself only when between 1 and this many shown rows have no
    ''' cached result.
    ''' </summary>
    Private Const AutoFetchLimit As Integer = 30
    ''' <summary>
    ''' Per-press cap for the offers button; above it the user is asked and only the first 300 ids
    ''' are sent.
    ''' </summary>
    Private Const FetchLimit As Integer = 300
    ''' <summary>
    ''' Maximum rows put in the grid; the status line still counts every match and notes the cap.
    ''' </summary>
    Private Const ShowLimit As Integer = 5000

    Private ReadOnly products As List(Of AumetCatalogProduct)
    Private ReadOnly linkedIds As HashSet(Of String)
    ''' <summary>
    ''' Stays Nothing when no product has a FirstSeen value, which FillGrid reports instead of the
    ''' baseline note.
    ''' </summary>
    Private ReadOnly firstDownload As Date?
    ''' <summary>
    ''' Products first seen at or before this moment are the baseline and never count as new;
    ''' Date.MinValue when there are no dates, so the later "greater than" test admits every dated
    ''' product.
    ''' </summary>
    Private ReadOnly baselineEnd As Date
    Private ReadOnly baselineCount As Integer

    ''' <summary>
    ''' Ordinal keys by product id. ShowOffers takes the first entry of each list for the row's
    ''' discount, net price and distributor, so list order decides what the row shows.
    ''' </summary>
    Private ReadOnly offersByProduct As New Dictionary(Of String, List(Of AumetOffer))(StringComparer.Ordinal)
    ''' <summary>
    ''' Error text per product id; ShowOffers gives it priority over offers, and ids found here are
    ''' left out of the auto-fetch set.
    ''' </summary>
    Private ReadOnly offerErrors As New Dictionary(Of String, String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Rebuilt on each FillGrid so results that arrive later can find their row; ids whose row has
    ''' left the grid are skipped by ShowOffers.
    ''' </summary>
    Private ReadOnly rowById As New Dictionary(Of String, DataGridViewRow)(StringComparer.Ordinal)
    Private cts As CancellationTokenSource

    Public Sub New(catalog As List(Of AumetCatalogProduct), linked As HashSet(Of String))
        Me.products = catalog
        Me.linkedIds = linked

        Dim dates As List(Of Date) = (From p As AumetCatalogProduct In catalog
                                      Where p.FirstSeen.HasValue
                                      Select p.FirstSeen.Value).ToList()
        If dates.Count > 0 Then
            Me.firstDownload = dates.Min()
            ' Example: an earliest FirstSeen at 09:00 puts baselineEnd at 21:00 the same day, so
            ' everything seen up to then belongs to the first download.
            Me.baselineEnd = Me.firstDownload.Value.AddHours(12)
            ' Number of baseline products, shown in the note that explains why they are not
            ' listed.
            Me.baselineCount = Aggregate d As Date In dates Where d <= Me.baselineEnd Into Count()
        Else
            Me.baselineEnd = Date.MinValue
        End If

        Me.Text = "أصناف أوميت الجديدة (مش مربوطة عندك)"
        Me.Font = New Drawing.Font("Tahoma", 9.0F)
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterParent
        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' Keeps the form at most 1250 by 720 but 20 pixels inside the working area, e.g. 1004 wide
        ' when the working area is 1024.
        Me.Size = New Size(Math.Min(1250, area.Width - 20), Math.Min(720, area.Height - 20))

        cboPeriod.Items.AddRange(New Object() {"النهارده", "امبارح", "آخر 7 أيام",
                                               "آخر 30 يوم", "أكتر (كل الجديد)", "فترة محددة"})
        ' Set before the SelectedIndexChanged handler is attached, so no fill runs in the
        ' constructor; the first fill comes from OnShown.
        cboPeriod.SelectedIndex = 0
        ' Default start for the custom period only; PeriodRange ignores the pickers for the other
        ' choices.
        dateFrom.Value = Date.Today.AddDays(-30)

        Dim toolbar As New FlowLayoutPanel() With {
            .Dock = DockStyle.Top,
            .AutoSize = True,
            .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .WrapContents = True,
            .Padding = New Padding(4, 3, 4, 2),
            .BackColor = Drawing.Color.WhiteSmoke
        }
        toolbar.Controls.Add(New Label() With {.Text = "ظهر على أوميت:", .AutoSize = True, .Margin = New Padding(4, 7, 2, 0)})
        toolbar.Controls.Add(cboPeriod)
        toolbar.Controls.Add(New Label() With {.Text = "من", .AutoSize = True, .Margin = New Padding(8, 7, 2, 0)})
        toolbar.Controls.Add(dateFrom)
        toolbar.Controls.Add(New Label() With {.Text = "إلى", .AutoSize = True, .Margin = New Padding(8, 7, 2, 0)})
        toolbar.Controls.Add(dateTo)
        toolbar.Controls.Add(New Label() With {.Text = "بحث:", .AutoSize = True, .Margin = New Padding(8, 7, 2, 0)})
        toolbar.Controls.Add(txtSearch)
        toolbar.Controls.Add(NewButton("عرض", 60, Drawing.Color.RoyalBlue, Sub() FillGrid()))
        ' Kept in a field, unlike the other buttons; pressing it while a fetch runs cancels
        ' instead of starting another.
        btnOffers = NewButton("هات أسعار وخصومات الموزعين", 190, Drawing.Color.DarkOrange,
                              AddressOf OffersButtonClick)
        toolbar.Controls.Add(btnOffers)
        toolbar.Controls.Add(NewButton("تصدير إكسل", 90, Drawing.Color.ForestGreen, Sub() ExportExcel()))

        Me.SetupGrid()

        Me.Controls.Add(grid)
        Me.Controls.Add(lblNote)
        Me.Controls.Add(toolbar)
        Me.Controls.Add(lblStatus)
        ' Puts the Fill-docked grid first in z-order so it is laid out last and only takes the
        ' space left by the toolbar and labels.
        grid.BringToFront()

        AddHandler cboPeriod.SelectedIndexChanged, AddressOf OnPeriodChanged
        AddHandler txtSearch.KeyDown,
            Sub(s, e)
                If e.KeyCode = Keys.Enter Then
                    ' Enter runs the filter; suppressing the key press keeps it from reaching the
                    ' text box.
                    e.SuppressKeyPress = True
                    FillGrid()
                End If
            End Sub
        AddHandler grid.CellDoubleClick,
            Sub(s, e)
                ' Header double-clicks arrive with RowIndex -1 and are ignored; the row Tag
                ' carries the catalog product.
                If e.RowIndex >= 0 Then ShowOfferDetails(TryCast(grid.Rows(e.RowIndex).Tag, AumetCatalogProduct))
            End Sub
        AddHandler Me.FormClosing, AddressOf OnFormClosing
        AddHandler Me.Shown, AddressOf OnShown
    End Sub

    ''' <summary>
    ''' Builds a flat colored toolbar button whose Click calls the given action.
    ''' </summary>
    Private Shared Function NewButton(caption As String, width As Integer, back As Drawing.Color,
                                      action As Action) As Button
        Dim btn As New Button() With {
            .Text = caption,
            .Width = width,
            .Height = 27,
            .BackColor = back,
            .ForeColor = Drawing.Color.White,
            .FlatStyle = FlatStyle.Flat,
            .Margin = New Padding(3, 2, 3, 2)
        }
        AddHandler btn.Click, Sub() action()
        Return btn
    End Function

    Private Sub SetupGrid()
        grid.Dock = DockStyle.Fill
        grid.ReadOnly = True
        grid.AllowUserToAddRows = False
        grid.AllowUserToDeleteRows = False
        grid.AllowUserToOrderColumns = True
        grid.RowHeadersVisible = False
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.BackgroundColor = Drawing.Color.White
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.DarkSlateGray
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Drawing.Font("Tahoma", 9.0F, Drawing.FontStyle.Bold)
        grid.ColumnHeadersHeight = 34
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grid.RowTemplate.Height = 23
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        ' Each entry is name, header, fill weight, format; an empty format leaves the default. The
        ' order must match the cell values passed to CreateCells in FillGrid.
        Dim defs As String()() = {
            New String() {"colSeen", "ظهر يوم", "70", "dd/MM/yyyy"},
            New String() {"colName", "الصنف على أوميت", "230", ""},
            New String() {"colNameEn", "الاسم الإنجليزي", "160", ""},
            New String() {"colBarcode", "الباركود", "95", ""},
            New String() {"colCategory", "التصنيف", "120", ""},
            New String() {"colKind", "النوع", "70", ""},
            New String() {"colPublic", "سعر الجمهور (البيع)", "65", "0.##"},
            New String() {"colDiscount", "أحسن خصم %", "55", "0.##"},
            New String() {"colNet", "صافي الشراء", "65", "0.##"},
            New String() {"colDistributor", "أرخص موزع", "150", ""},
            New String() {"colCount", "عدد الموزعين", "50", "0"},
            New String() {"colStock", "المتاح عنده", "50", "0"},
            New String() {"colId", "رقم أوميت", "60", ""}
        }
        For Each def As String() In defs
            Dim col As New DataGridViewTextBoxColumn() With {
                .Name = def(0),
                .HeaderText = def(1),
                .FillWeight = CSng(def(2)),
                .MinimumWidth = 45,
                .SortMode = DataGridViewColumnSortMode.Automatic
            }
            If def(3) <> "" Then col.DefaultCellStyle.Format = def(3)
            grid.Columns.Add(col)
        Next
        grid.Columns("colDiscount").DefaultCellStyle.ForeColor = Drawing.Color.SeaGreen
        grid.Columns("colNet").DefaultCellStyle.Font = New Drawing.Font("Tahoma", 9.0F, Drawing.FontStyle.Bold)
        GridLayoutStore.Attach(grid, "frmAumetNewProducts.grid", Nothing)
    End Sub

    ''' <summary>
    ''' Returns a half-open local range, from inclusive and to exclusive. Example: "last 7 days"
    ''' gives today minus 6 up to tomorrow midnight, which is seven whole days including today.
    ''' </summary>
    Private Sub PeriodRange(ByRef fromLocal As Date, ByRef toLocal As Date)
        ' Default end is tomorrow at midnight so all of today is included.
        toLocal = Date.Today.AddDays(1)
        Select Case cboPeriod.SelectedIndex
            Case 0 ' النهارده
                fromLocal = Date.Today
            Case 1 ' امبارح
                fromLocal = Date.Today.AddDays(-1)
                toLocal = Date.Today
            Case 2 ' آخر 7 أيام
                fromLocal = Date.Today.AddDays(-6)
            Case 3 ' آخر 30 يوم
                fromLocal = Date.Today.AddDays(-29)
            Case 4 ' أكتر (كل الجديد)
                ' No lower bound: every product after the baseline counts.
                fromLocal = Date.MinValue
            Case Else ' فترة محددة
                fromLocal = dateFrom.Value.Date
                ' Adds a day so the whole chosen end day is included.
                toLocal = dateTo.Value.Date.AddDays(1)
        End Select
    End Sub

    Private Sub FillGrid()
        Dim fromLocal As Date
        Dim toLocal As Date
        PeriodRange(fromLocal, toLocal)
        Dim term As String = txtSearch.Text.Trim()

        ' Keeps dated, non-baseline, unlinked products inside the range; search is a
        ' current-culture, case-insensitive substring test over Arabic name, English name, display
        ' name and barcode joined by spaces; newest first.
        Dim rows As List(Of AumetCatalogProduct) =
            (From p As AumetCatalogProduct In products
             Where p.FirstSeen.HasValue AndAlso
                   p.FirstSeen.Value > Me.baselineEnd AndAlso
                   p.FirstSeen.Value >= fromLocal AndAlso p.FirstSeen.Value < toLocal AndAlso
                   Not linkedIds.Contains(p.Id) AndAlso
                   (term = "" OrElse
                    (p.NameAr & " " & p.NameEn & " " & p.DisplayName & " " & p.Barcode).IndexOf(
                        term, StringComparison.CurrentCultureIgnoreCase) >= 0)
             Order By p.FirstSeen.Value Descending).ToList()

        grid.Rows.Clear()
        rowById.Clear()
        Dim toAdd As New List(Of DataGridViewRow)()
        For Each p As AumetCatalogProduct In rows.Take(ShowLimit)
            Dim row As New DataGridViewRow()
            ' Medicine or non-medicine, plus a cooled marker when IsCold is set.
            Dim kindText As String = If(p.IsMedicine, "دواء", "غير دوائي") &
                                     If(p.IsCold, " · مبرد", "")
            ' عمودا الخصم والصافي بيتعبوا من البحث المباشر، مش من الكتالوج
            row.CreateCells(grid, p.FirstSeen.Value,
                            If(p.NameAr <> "", p.NameAr, p.DisplayName),
                            p.NameEn, p.Barcode, p.Category, kindText,
                            If(p.PublicPrice.HasValue, CObj(p.PublicPrice.Value), Nothing),
                            Nothing, Nothing, "", Nothing, Nothing, p.Id)
            row.Tag = p
            toAdd.Add(row)
            ' Same id twice would keep only the later row in the index.
            rowById(p.Id) = row
        Next
        grid.Rows.AddRange(toAdd.ToArray())

        ' الأصناف اللي كنت جيبت أسعارها قبل الفلترة: أرجعها واحدة ولا نعبّر ولا نحمّل تاني
        For Each id As String In rowById.Keys.ToList()
            If offersByProduct.ContainsKey(id) OrElse offerErrors.ContainsKey(id) Then
                ShowOffers(id)
            End If
        Next

        If firstDownload Is Nothing Then
            lblNote.Text = "كتالوج أوميت مش متحمّل على الجهاز."
        Else
            lblNote.Text = String.Format(
                "أول تحميل للكتالوج على الجهاز ده كان {0:dd/MM/yyyy}، والـ {1:N0} صنف اللي " &
                "نزلوا فيه مش بيتحسبوا جداد. الجديد هو اللي بيظهر في أي ""تحديث كتالوج " &
                "أوميت والأسعار"" بعد كده." & Environment.NewLine &
                "سعر الجمهور من الكتالوج. الخصم والموزع بييجوا من أوميت مباشرة: " &
                "دوس ""هات أسعار وخصومات الموزعين""، أو دبل كليك على الصنف تشوف كل الموزعين.",
                firstDownload.Value, baselineCount)
        End If
        ' Example: 6200 matches shows 5000 rows and the status adds the "first 5,000 shown"
        ' suffix.
        lblStatus.Text = String.Format("{0:N0} صنف جديد في الفترة دي{1}.",
                                       rows.Count,
                                       If(rows.Count > ShowLimit,
                                          String.Format(" (معروض أول {0:N0})", ShowLimit), ""))

        ' شبكة أمان: أي صنف لسه من غير صف (فلتر اتغير وهو بيجيب) يتعبى لما يخلص
        Dim missing As List(Of String) =
            (From id As String In rowById.Keys
             Where Not offersByProduct.ContainsKey(id) AndAlso Not offerErrors.ContainsKey(id)).ToList()
        ' Example: a search that narrows to 12 new products fetches them automatically, while 31
        ' waits for the button.
        If cts Is Nothing AndAlso missing.Count > 0 AndAlso missing.Count <= AutoFetchLimit Then
            FetchOffersAsync(missing)
        End If
    End Sub

    ''' <summary>
    ''' Writes one id's cached outcome into its row; does nothing if the form is disposed, the id
    ''' has no row, or the row is no longer in a grid.
    ''' </summary>
    Private Sub ShowOffers(id As String)
        If Me.IsDisposed Then Return
        Dim row As DataGridViewRow = Nothing
        If Not rowById.TryGetValue(id, row) OrElse row.DataGridView Is Nothing Then Return

        Dim errText As String = Nothing
        ' An error marks the distributor cell in red and skips all price columns.
        If offerErrors.TryGetValue(id, errText) Then
            row.Cells("colDistributor").Value = "تعذر: " & errText
            row.Cells("colDistributor").Style.ForeColor = Drawing.Color.Firebrick
            Return
        End If

        Dim offers As List(Of AumetOffer) = Nothing
        If Not offersByProduct.TryGetValue(id, offers) Then Return
        ' An empty list means no distributor offers the product, shown in gray with a count of
        ' zero.
        If offers.Count = 0 Then
            row.Cells("colDistributor").Value = "مفيش موزع متاح دلوقتي"
            row.Cells("colDistributor").Style.ForeColor = Drawing.Color.Gray
            row.Cells("colCount").Value = 0
            Return
        End If

        ' الخصم والصافي بيييجوا من وش البحث المباشر (الكتالوج ما فيهوش أسعار الشراء)
        Dim o As AumetOffer = offers(0)
        row.Cells("colDiscount").Value = If(o.Discount.HasValue, CObj(o.Discount.Value), Nothing)
        row.Cells("colNet").Value = If(o.Price.HasValue, CObj(o.Price.Value), Nothing)
        row.Cells("colDistributor").Value = o.Distributor
        row.Cells("colDistributor").Style.ForeColor = Drawing.Color.Black
        ' Counts distinct EntityId values, so five offers from three entities show 3.
        row.Cells("colCount").Value = offers.Select(Function(x) x.EntityId).Distinct().Count()
        row.Cells("colStock").Value = o.Stock
        ' The catalog public price wins; the offer's public price fills the cell only when the
        ' catalog had none.
        If row.Cells("colPublic").Value Is Nothing AndAlso o.PublicPrice.HasValue Then
            row.Cells("colPublic").Value = o.PublicPrice.Value
        End If
    End Sub

    ''' <summary>
    ''' Exports visible columns in their on-screen order, including any reordering by the user,
    ''' writing each cell's formatted text so the grid's number and date formats carry over.
    ''' </summary>
    Private Sub ExportExcel()
        ' Empty grid means no dialog and no file.
        If grid.Rows.Count = 0 Then Return
        Using dlg As New SaveFileDialog()
            dlg.Filter = "Excel Workbook (*.xlsx)|*.xlsx"
            dlg.FileName = "aumet-new-products-" & Date.Now.ToString("yyyyMMdd",
                                                   System.Globalization.CultureInfo.InvariantCulture) & ".xlsx"
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Using wb As New XLWorkbook()
                    Dim ws As IXLWorksheet = wb.Worksheets.Add("أصناف أوميت الجديدة")
                    ws.RightToLeft = True
                    Dim cols As List(Of DataGridViewColumn) =
                        (From c As DataGridViewColumn In grid.Columns.Cast(Of DataGridViewColumn)()
                         Where c.Visible
                         Order By c.DisplayIndex).ToList()
                    For c As Integer = 0 To cols.Count - 1
                        ' Headers go to row 1 and data starts at row 2, both one-based in
                        ' ClosedXML.
                        ws.Cell(1, c + 1).Value = cols(c).HeaderText
                    Next
                    For r As Integer = 0 To grid.Rows.Count - 1
                        For c As Integer = 0 To cols.Count - 1
                            ws.Cell(r + 2, c + 1).Value =
                                Convert.ToString(grid.Rows(r).Cells(cols(c).Index).FormattedValue)
                        Next
                    Next
                    ws.Row(1).Style.Font.Bold = True
                    ws.Columns().AdjustToContents()
                    wb.SaveAs(dlg.FileName)
                End Using
                lblStatus.Text = "اتحفظ: " & dlg.FileName
            Catch ex As Exception
                ' Any failure while building or saving the workbook is shown to the user and the
                ' status line is left unchanged.
                MessageBox.Show(ex.Message, "تصدير", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub OnPeriodChanged(sender As Object, e As EventArgs)
        ' Index 5 is the custom range: it enables the pickers but does not refill, leaving that to
        ' the show button or Enter.
        Dim custom As Boolean = (cboPeriod.SelectedIndex = 5)
        dateFrom.Enabled = custom
        dateTo.Enabled = custom
        If Not custom Then FillGrid()
    End Sub

    Private Sub OnFormClosing(sender As Object, e As FormClosingEventArgs)
        ' Asks a running fetch to stop when the form closes.
        If cts IsNot Nothing Then cts.Cancel()
    End Sub

    Private Sub OnShown(sender As Object, e As EventArgs)
        FillGrid()
    End Sub

    ''' <summary>
    ''' Acts as a toggle: while a fetch runs the press cancels it, otherwise it fetches offers for
    ''' the chosen rows.
    ''' </summary>
    Private Async Sub OffersButtonClick()
        If cts IsNot Nothing Then
            cts.Cancel()
            Return
        End If
        Dim ids As List(Of String) = (From r As DataGridViewRow In grid.SelectedRows.Cast(Of DataGridViewRow)()
                                      Select p = TryCast(r.Tag, AumetCatalogProduct)
                                      Where p IsNot Nothing Select p.Id).ToList()
        ' Zero or one selected row, e.g. the default selection, falls back to every row in the
        ' grid.
        If ids.Count <= 1 Then
            ids = (From r As DataGridViewRow In grid.Rows.Cast(Of DataGridViewRow)()
                   Select p = TryCast(r.Tag, AumetCatalogProduct)
                   Where p IsNot Nothing Select p.Id).ToList()
        End If
        ' Drops ids that already have offers; ids that only have an error stay in and are tried
        ' again.
        ids = (From id As String In ids Where Not offersByProduct.ContainsKey(id)).ToList()
        If ids.Count = 0 Then
            lblStatus.Text = "الأسعار ظاهرة بالفعل للأصناف دي."
            Return
        End If
        If ids.Count > FetchLimit Then
            If MessageBox.Show(
                String.Format("فيه {0:N0} صنف. هنجيب أسعار أول {1:N0} بس عشان ما ناخدش " &
                              "وقت طويل. (تقدر تحدد أصناف بعينها وتدوس الزرار.) نكمّل؟",
                              ids.Count, FetchLimit),
                "أسعار الموزعين", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> DialogResult.OK Then Return
            ' Example: 450 pending ids with OK pressed fetches the first 300 in grid order.
            ids = ids.Take(FetchLimit).ToList()
        End If
        Await FetchOffersAsync(ids)
    End Sub

    ''' <summary>
    ''' Shows every offer for a product in a modal popup, first fetching that single id when it is
    ''' not cached and no other fetch is running.
    ''' </summary>
    Private Async Sub ShowOfferDetails(p As AumetCatalogProduct)
        If p Is Nothing Then Return
        If Not offersByProduct.ContainsKey(p.Id) Then
            If cts IsNot Nothing Then
                lblStatus.Text = "استنى لما جلب الأسعار يخلص، أو دوس إيقاف."
                Return
            End If
            Await FetchOffersAsync(New List(Of String) From {p.Id})
        End If
        Dim offers As List(Of AumetOffer) = Nothing
        ' The fetch may still leave no entry, e.g. after an error or cancel, in which case no
        ' popup opens.
        If Not offersByProduct.TryGetValue(p.Id, offers) Then Return

        Using popup As New Form() With {
            .Text = "الموزعين: " & If(p.NameAr <> "", p.NameAr, p.DisplayName),
            .Size = New Size(760, 380),
            .StartPosition = FormStartPosition.CenterParent,
            .RightToLeft = RightToLeft.Yes,
            .RightToLeftLayout = True,
            .Font = New Drawing.Font("Tahoma", 9.0F)
        }
            Dim g As New DataGridView() With {
                .Dock = DockStyle.Fill,
                .ReadOnly = True,
                .AllowUserToAddRows = False,
                .RowHeadersVisible = False,
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
                .BackgroundColor = Drawing.Color.White,
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            }
            g.Columns.Add("colDist", "الموزع")
            g.Columns.Add("colDisc", "الخصم %")
            g.Columns.Add("colNet", "صافي الشراء")
            g.Columns.Add("colPub", "سعر الجمهور")
            g.Columns.Add("colStock", "المتاح")
            g.Columns.Add("colExp", "الصلاحية")
            g.Columns("colDist").FillWeight = 220
            ' Numbers are written with invariant culture and up to two decimals, one row per offer
            ' in list order.
            For Each o As AumetOffer In offers
                g.Rows.Add(o.Distributor,
                           If(o.Discount.HasValue, o.Discount.Value.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture), ""),
                           If(o.Price.HasValue, o.Price.Value.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture), ""),
                           If(o.PublicPrice.HasValue, o.PublicPrice.Value.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture), ""),
                           CObj(o.Stock), o.Expiry)
            Next
            Dim note As New Label() With {
                .Dock = DockStyle.Top,
                .Height = 26,
                .TextAlign = ContentAlignment.MiddleRight,
                .Text = If(offers.Count = 0, "مفيش موزع عنده الصنف ده متاح دلوقتي.",
                           String.Format("{0:N0} عرض متاح، مترتبين من الأرخص.", offers.Count))
            }
            popup.Controls.Add(g)
            popup.Controls.Add(note)
            ' Modal; the Using block disposes the popup and its grid after it closes.
            popup.ShowDialog(Me)
        End Using
    End Sub
End Class
