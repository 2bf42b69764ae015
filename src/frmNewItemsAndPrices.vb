' Builds two tabs of a docked form in code when the form loads: an online catalog browser on
' tabOnline and a market price importer and browser on tabMarkt. On the catalog tab, toolbar
' controls pick a report kind, category, search text and period. Their handlers route into
' RefreshCodnaCategories, RunCodnaSearch and SearchCodnaAllCategories, and ShowCodnaTable binds
' the resulting DataTable to codnaGrid with weighted column widths. Each tab pages with an offset
' field (codnaOffset, aumetOffset) that Previous and Next move by one page size, and changing the
' filters resets browsing through ResetCodnaBrowse or ResetAumetBrowse. The market tab keeps three
' keyed DataTables (products, offers, distributors) that FillAumetProduct and AddAllAumetFields
' update row by row from JSON tokens, and the shared aumetStop flag carries stop requests.
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class frmNewItemsAndPrices
    Inherits DockContent

#Region "Codna Drug online tab"

    ' ===== Initializer: Codna Drug tab (built entirely in code) =====
    Private Sub InitializeCodna(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.tabOnline.Text = "Codna Items"
        ' A FlowLayoutPanel with AutoScroll lays the many filters out in flow order and keeps them
        ' reachable when the tab is narrow.
        Me.codnaToolbar = New System.Windows.Forms.FlowLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 84, .AutoScroll = True, .Padding = New System.Windows.Forms.Padding(4)}
        ' Filter kind: which Codna report to show.
        Me.codnaKind = New System.Windows.Forms.ComboBox With {.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList, .Width = 210}
        ' The order of these four entries matters: the handlers test SelectedIndex 0 (category
        ' filter), any non-zero index (product and distributor code boxes) and 3 (period filter).
        Me.codnaKind.Items.AddRange(New Object() {
            "الأصناف",
            "عروض وأسعار المخازن",
            "المخازن",
            "أسعار الجمهور اللي اتغيّرت"
        })
        ' This is set before the SelectedIndexChanged handler is attached below, so that handler
        ' does not run here; the explicit hiding near the end of this method sets the initial
        ' state instead.
        Me.codnaKind.SelectedIndex = 0
        Me.codnaSearch = New System.Windows.Forms.TextBox With {.Width = 220}
        Me.codnaProduct = New System.Windows.Forms.TextBox With {.Width = 90}
        Me.codnaDistributor = New System.Windows.Forms.TextBox With {.Width = 90}
        ' Period picker (visibility follows the chosen period).
        Me.codnaDate = New System.Windows.Forms.DateTimePicker With {.Format = System.Windows.Forms.DateTimePickerFormat.Short, .Width = 120, .Visible = False, .Value = DateTime.Today.AddDays(-6)}
        Me.codnaDateTo = New System.Windows.Forms.DateTimePicker With {.Format = System.Windows.Forms.DateTimePickerFormat.Short, .Width = 120, .Visible = False}
        Me.codnaPeriod = New System.Windows.Forms.ComboBox With {.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList, .Width = 130, .Visible = False}
        ' applyPeriod treats index 4, the last entry, as the custom range, so reordering these
        ' entries changes which preset shows the date pickers.
        Me.codnaPeriod.Items.AddRange(New Object() {"النهارده", "امبارح", "آخر 7 أيام", "آخر 30 يوم", "فترة محددة"})
        Me.codnaPeriod.SelectedIndex = 0
        ' Items are CodnaCategoryItem objects; DisplayMember and ValueMember name their Text and
        ' Value properties, and the first entry carries an empty value.
        Me.codnaCategory = New System.Windows.Forms.ComboBox With {.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList, .Width = 260, .DisplayMember = "Text", .ValueMember = "Value"}
        Me.codnaCategory.Items.Add(New CodnaCategoryItem("كل التصنيفات", ""))
        ' This selection happens before the category handler is attached, so loading the form does
        ' not call RunCodnaSearch.
        Me.codnaCategory.SelectedIndex = 0
        Dim lblCategory As New System.Windows.Forms.Label With {.Text = "التصنيف", .AutoSize = True, .Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)}
        Dim btnSearch As New System.Windows.Forms.Button With {.Text = "بحث / تحديث", .AutoSize = True}
        Me.codnaJoin = New System.Windows.Forms.Button With {.Text = "طلب الانضمام لكودنا درج", .AutoSize = True, .BackColor = System.Drawing.Color.FromArgb(20, 99, 230), .ForeColor = System.Drawing.Color.White, .FlatStyle = System.Windows.Forms.FlatStyle.Flat}
        Dim btnConnect As New System.Windows.Forms.Button With {.Text = "عندي مفتاح API", .AutoSize = True}
        Dim btnToExcel As New System.Windows.Forms.Button With {.Text = "Excel الصفحة", .AutoSize = True}
        Me.codnaPrevious = New System.Windows.Forms.Button With {.Text = "السابق", .Enabled = False}
        Me.codnaNext = New System.Windows.Forms.Button With {.Text = "التالي", .Enabled = False}
        Me.codnaStatus = New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 35, .Text = "اضغط بحث لعرض أصناف كودنا درج. لو الصيدلية مش مشتركة، اضغط طلب الانضمام لكودنا درج."}

        Dim lblName As New System.Windows.Forms.Label With {.Text = "اسم عربي / إنجليزي / كود دولي", .AutoSize = True, .Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)}
        Dim lblProduct As New System.Windows.Forms.Label With {.Text = "كود الصنف", .AutoSize = True, .Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)}
        Dim lblDist As New System.Windows.Forms.Label With {.Text = "كود المخزن", .AutoSize = True, .Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)}
        Dim lblPeriod As New System.Windows.Forms.Label With {.Text = "الفترة", .AutoSize = True, .Padding = New System.Windows.Forms.Padding(0, 6, 0, 0), .Visible = False}
        Dim lblFrom As New System.Windows.Forms.Label With {.Text = "من", .AutoSize = True, .Padding = New System.Windows.Forms.Padding(0, 6, 0, 0), .Visible = False}
        Dim lblTo As New System.Windows.Forms.Label With {.Text = "إلى", .AutoSize = True, .Padding = New System.Windows.Forms.Padding(0, 6, 0, 0), .Visible = False}

        ' This array sets the flow order of the toolbar, with each label placed directly before
        ' the control it names.
        Me.codnaToolbar.Controls.AddRange(New System.Windows.Forms.Control() {Me.codnaKind, lblCategory, Me.codnaCategory, lblName, Me.codnaSearch, lblProduct, Me.codnaProduct, lblDist, Me.codnaDistributor, lblPeriod, Me.codnaPeriod, lblFrom, Me.codnaDate, lblTo, Me.codnaDateTo, btnSearch, Me.codnaPrevious, Me.codnaNext, Me.codnaJoin, btnConnect, btnToExcel})
        ' Toggle period date pickers when the user changes the period preset.
        Dim applyPeriod = Sub()
                              ' A hidden period box never counts as custom, so switching to a
                              ' report without a period hides the date pickers even if index 4 is
                              ' still selected.
                              Dim isCustom As Boolean = Me.codnaPeriod.Visible AndAlso (Me.codnaPeriod.SelectedIndex = 4)
                              lblFrom.Visible = isCustom
                              Me.codnaDate.Visible = isCustom
                              lblTo.Visible = isCustom
                              Me.codnaDateTo.Visible = isCustom
                          End Sub
        AddHandler Me.codnaPeriod.SelectedIndexChanged, Sub(sender2 As Object, e2 As System.EventArgs) applyPeriod()

        ' The grid is read-only with full-row selection, and wrapped cells with AllCells row
        ' sizing let multi-line values, such as those built by TwoLines, show in full.
        Me.codnaGrid = New System.Windows.Forms.DataGridView With {.Dock = System.Windows.Forms.DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RightToLeft = System.Windows.Forms.RightToLeft.Yes, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells, .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect, .RowHeadersVisible = False, .BackgroundColor = System.Drawing.Color.White}
        Me.codnaGrid.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        Me.codnaGrid.AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(246, 248, 251)
        ' The add order sets the docking: the Fill grid goes in first, so it is docked last and
        ' takes only the space left by the Top toolbar and the Bottom status label.
        Me.tabOnline.Controls.Add(Me.codnaGrid)
        Me.tabOnline.Controls.Add(Me.codnaToolbar)
        Me.tabOnline.Controls.Add(Me.codnaStatus)

        ' The search button calls RefreshCodnaCategories rather than RunCodnaSearch; searching
        ' when the category changes is wired on the next line.
        AddHandler btnSearch.Click, Sub(sender2 As Object, e2 As System.EventArgs) RefreshCodnaCategories()
        AddHandler Me.codnaCategory.SelectedIndexChanged, Sub(sender2 As Object, e2 As System.EventArgs) RunCodnaSearch()
        AddHandler Me.codnaPrevious.Click, Sub(sender2 As Object, e2 As System.EventArgs)
                                               ' This guard keeps the offset from going negative:
                                               ' with a page size of 100, an offset of 100 moves
                                               ' back to 0, and at 0 nothing happens.
                                               If Me.codnaOffset >= Me.codnaPageSize Then
                                                   Me.codnaOffset -= Me.codnaPageSize
                                                   RunCodnaSearch()
                                               End If
                                           End Sub
        AddHandler Me.codnaNext.Click, Sub(sender2 As Object, e2 As System.EventArgs)
                                           ' Forward paging adds one page size and reloads, e.g.
                                           ' offset 200 becomes 300 with a page size of 100.
                                           Me.codnaOffset += Me.codnaPageSize
                                           RunCodnaSearch()
                                       End Sub
        AddHandler btnConnect.Click, AddressOf SetupCodna
        AddHandler Me.codnaJoin.Click, AddressOf JoinCodna
        ' SuppressKeyPress stops the Enter key from reaching the text box, and Enter runs
        ' SearchCodnaAllCategories instead of RunCodnaSearch.
        AddHandler Me.codnaSearch.KeyDown, Async Sub(sender2 As Object, e2 As System.Windows.Forms.KeyEventArgs)
                                               If e2.KeyCode = System.Windows.Forms.Keys.Enter Then
                                                   e2.SuppressKeyPress = True
                                                   Await SearchCodnaAllCategories()
                                               End If
                                           End Sub
        ' Visibility follows the report kind: index 0 shows only the category filter, every other
        ' kind shows the product and distributor code boxes, and only kind 3 shows the period box,
        ' from which applyPeriod then derives the date pickers.
        AddHandler Me.codnaKind.SelectedIndexChanged, Sub(sender2 As Object, e2 As System.EventArgs)
                                                          Dim kind As Integer = Me.codnaKind.SelectedIndex
                                                          lblCategory.Visible = (kind = 0)
                                                          Me.codnaCategory.Visible = (kind = 0)
                                                          lblProduct.Visible = (kind <> 0)
                                                          Me.codnaProduct.Visible = (kind <> 0)
                                                          lblDist.Visible = (kind <> 0)
                                                          Me.codnaDistributor.Visible = (kind <> 0)
                                                          lblPeriod.Visible = (kind = 3)
                                                          Me.codnaPeriod.Visible = (kind = 3)
                                                          applyPeriod()
                                                      End Sub
        ' Items report: the product and distributor codes don't apply.
        lblProduct.Visible = False
        Me.codnaProduct.Visible = False
        lblDist.Visible = False
        Me.codnaDistributor.Visible = False
        ' Any change to one of the three text filters calls ResetCodnaBrowse.
        For Each box As System.Windows.Forms.TextBox In {Me.codnaSearch, Me.codnaProduct, Me.codnaDistributor}
            AddHandler box.TextChanged, Sub(sender2 As Object, e2 As System.EventArgs) ResetCodnaBrowse()
        Next
        AddHandler Me.codnaGrid.CellDoubleClick, Async Sub(sender2 As Object, e2 As System.Windows.Forms.DataGridViewCellEventArgs)
                                                     ' RowIndex -1 is the header row; Codna_rows maps
                                                     ' grid row indexes to JSON tokens, and rows that are
                                                     ' not in it are ignored.
                                                     If e2.RowIndex < 0 OrElse e2.ColumnIndex < 0 OrElse Not Me.Codna_rows.ContainsKey(e2.RowIndex) Then Return
                                                     Dim row = Me.Codna_rows(e2.RowIndex)
                                                     ' The id and name go through CodnaText, so missing
                                                     ' fields arrive as empty strings.
                                                     Await ShowCodnaItemPages(CodnaText(row, "id"), CodnaText(row, "name"))
                                                 End Sub
        ' Every time the online tab is selected, the current search runs again.
        AddHandler Me.tabMain.SelectedIndexChanged, Sub(sender2 As Object, e2 As System.EventArgs)
                                                        If Me.tabMain.SelectedTab Is Me.tabOnline Then RunCodnaSearch()
                                                    End Sub
        AddHandler btnToExcel.Click, Async Sub(sender2 As Object, e2 As System.EventArgs) Await ExportCodnaExcel()
    End Sub

    ''' <summary>Connect this install to a Codna API key (saved in SQL).</summary>
    Private Sub SetupCodna(sender As System.Object, e As System.EventArgs)
        ' The modal dialog is owned by this form, and Using disposes it once ShowDialog returns.
        Using f As New System.Windows.Forms.Form With {.Text = "ربط البرنامج بمفتاح API - Codna Drug", .Width = 500, .Height = 200, .StartPosition = System.Windows.Forms.FormStartPosition.CenterParent, .RightToLeft = System.Windows.Forms.RightToLeft.Yes, .RightToLeftLayout = True}
            ' The input is masked and laid out left-to-right, so a Latin key reads correctly
            ' inside the right-to-left dialog.
            Dim key As New System.Windows.Forms.TextBox With {.Dock = System.Windows.Forms.DockStyle.Top, .UseSystemPasswordChar = True, .RightToLeft = System.Windows.Forms.RightToLeft.No}
            Dim info As New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 55, .Text = "أدخل مفتاح API من كودنا (صلاحية catalog:read و prices:read)." & Environment.NewLine & "المفتاح بيتحفظ في قاعدة SQL الحالية لكل الأجهزة."}
            ' DialogResult None stops a click from closing the dialog on its own; the click
            ' handler closes it only after saving succeeds.
            Dim save As New System.Windows.Forms.Button With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 35, .Text = "حفظ وربط", .DialogResult = System.Windows.Forms.DialogResult.None}
            f.Controls.Add(key)
            f.Controls.Add(info)
            f.Controls.Add(save)
            ' AcceptButton lets Enter in the key box trigger the same save handler.
            f.AcceptButton = save

            AddHandler save.Click, Sub(sender2 As Object, e2 As System.EventArgs)
                                       Try
                                           ' The key is saved first, then the client is
                                           ' re-initialized, then the dialog closes; if either
                                           ' call throws, the message is shown and the dialog
                                           ' stays open for another try.
                                           arCodnaApi.SaveApiKey(key.Text)
                                           InitializeCodnaClient()
                                           f.DialogResult = System.Windows.Forms.DialogResult.OK
                                           f.Close()
                                           Me.codnaStatus.Text = "تم ربط البرنامج بكودنا درج عبر SQL."
                                       Catch ex As Exception
                                           MessageBox.Show(ex.Message, "Codna Drug", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                       End Try
                                   End Sub

            f.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Null-safe access to a field on a Codna response item.</summary>
    Private Shared Function CodnaText(token As Newtonsoft.Json.Linq.JToken, name As String) As String
        ' A Nothing token gives a Nothing child, which the next line turns into "".
        Dim child As Newtonsoft.Json.Linq.JToken = If(token IsNot Nothing, token(name), Nothing)
        ' JSON null and missing fields both become "", so callers compare with "" and never need
        ' to check for Nothing.
        If child Is Nothing OrElse child.Type = Newtonsoft.Json.Linq.JTokenType.Null Then Return ""
        ' Scalars give their plain text (strings without quotes), while objects and arrays give
        ' compact one-line JSON such as ["a","b"].
        Return If(TypeOf child Is Newtonsoft.Json.Linq.JValue, child.ToString(), child.ToString(Newtonsoft.Json.Formatting.None))
    End Function

    ''' <summary>
    ''' Formats a numeric field for display: "12.500" gives "12.5", "7.00" gives "7" and "3.456"
    ''' gives "3.46"; a value that does not parse, including "", is returned unchanged.
    ''' </summary>
    Private Shared Function Money(token As Newtonsoft.Json.Linq.JToken,
                                  name As String) As String
        Dim value As String = CodnaText(token, name)
        Dim number As Decimal
        ' InvariantCulture makes "." the decimal separator whatever the machine locale, and
        ' NumberStyles.Any also accepts signs, thousands separators and currency symbols.
        If Decimal.TryParse(value,
                            Globalization.NumberStyles.Any,
                            Globalization.CultureInfo.InvariantCulture,
                            number) Then
            Return number.ToString("0.##", Globalization.CultureInfo.InvariantCulture)
        End If
        Return value
    End Function

    ''' <summary>Join the main and sub category of a Codna item from its columns.</summary>
    Private Shared Function CategoryText(item As JToken) As String
        ' Examples: main "A" with sub "B" gives "A / B", and main "A" alone gives "A"; with no
        ' main category the single "category" field is returned, even when sub_category is set.
        Dim main As String = CodnaText(item, "main_category")
        Dim sub1 As String = CodnaText(item, "sub_category")
        If main = "" Then Return CodnaText(item, "category")
        Return If(sub1 <> "", main & " / " & sub1, main)
    End Function

    ''' <summary>Join the Arabic and English name into one two-line cell value.</summary>
    Private Shared Function TwoLines(ar As String, en As String) As String
        ' The first argument goes on the first line and the second below it; if one is empty the
        ' other is returned alone, and two empties give "".
        If ar <> "" AndAlso en <> "" Then Return ar & Environment.NewLine & en
        Return If(ar <> "", ar, en)
    End Function


    ''' <summary>Fill the grid with the given table.</summary>
    Private Sub ShowCodnaTable(table As System.Data.DataTable)
        ' Binding creates grid columns named after the table's columns, which is why the weights
        ' below match on those header names.
        Me.codnaGrid.DataSource = table
        ' FillWeight only matters relative to the other columns under Fill sizing: a name column
        ' at 260 beside two default columns at 75 gets 260/410, about 63% of the width.
        For Each column As System.Windows.Forms.DataGridViewColumn In Me.codnaGrid.Columns
            ' The weight tiers are: item name 260; active ingredient and store 160; category and
            ' company 120; code-prefixed, quantity and count columns 55; any other column 75.
            column.FillWeight = If(column.Name = "الصنف", 260, If(column.Name = "المادة الفعالة" OrElse column.Name = "المخزن", 160,
                                   If(column.Name = "التصنيف" OrElse column.Name = "الشركة", 120, If(column.Name.StartsWith("كود") OrElse column.Name = "الكمية" OrElse column.Name = "عدد العروض" OrElse column.Name = "المخازن", 55, 75))))
            ' The item-name column keeps at least 220 pixels when the grid is narrow, while every
            ' other column may shrink to 50.
            column.MinimumWidth = If(column.Name = "الصنف", 220, 50)
        Next
    End Sub

#End Region

#Region "Aumet tab"

    ''' <summary>
    ''' Builds the market tab on form load: toolbar inputs, three bound grids plus an import log
    ''' page, a progress strip, and paging.
    ''' </summary>
    Private Sub InitializeAumet(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim toolbar As New System.Windows.Forms.FlowLayoutPanel() With {
.Dock = System.Windows.Forms.DockStyle.Top,
.Height = 80,
.AutoScroll = True}
        ' These set the page range for an import, 1 to 10 by default, with each bound between 1
        ' and 1,000,000.
        aumetStart = New System.Windows.Forms.NumericUpDown With {.Minimum = 1, .Maximum = 1000000, .Value = 1, .Width = 80}
        aumetEnd = New System.Windows.Forms.NumericUpDown With {.Minimum = 1, .Maximum = 1000000, .Value = 10, .Width = 80}
        ' The interval is in milliseconds, from 1 to 60 seconds in one-second steps, with 2
        ' seconds as the default.
        aumetDelay = New System.Windows.Forms.NumericUpDown With {.Minimum = 1000, .Maximum = 60000, .Value = 2000, .Increment = 1000, .Width = 80}
        ' AumetFolder uses this number to pick the per-country storage folder; 32 is the default
        ' named in the label text.
        aumetCountry = New System.Windows.Forms.NumericUpDown With {.Minimum = 1, .Maximum = 100000, .Value = 32, .Width = 75}
        aumetSearch = New System.Windows.Forms.TextBox With {.Width = 190}
        aumetImport = New System.Windows.Forms.Button With {.Text = "تحميل / تحديث أسعار الموزعين", .AutoSize = True}
        Dim btnStop As New System.Windows.Forms.Button With {.Text = "إيقاف", .AutoSize = True}
        Dim btnLoad As New System.Windows.Forms.Button With {.Text = "عرض المحفوظ", .AutoSize = True}
        aumetStatus = New System.Windows.Forms.Label With {.AutoSize = True, .Text = "مصر = 32. المحفوظ يفتح بدون تحميل. التحديث يراجع النطاق ويضيف الجديد والمتغير فقط."}
        toolbar.Controls.AddRange(New System.Windows.Forms.Control() {
    New System.Windows.Forms.Label With {.Text = "رقم الدولة (مصر 32)", .AutoSize = True}, aumetCountry,
    New System.Windows.Forms.Label With {.Text = "بحث محلي", .AutoSize = True}, aumetSearch,
    New System.Windows.Forms.Label With {.Text = "من صفحة", .AutoSize = True}, aumetStart,
    New System.Windows.Forms.Label With {.Text = "إلى صفحة", .AutoSize = True}, aumetEnd,
    New System.Windows.Forms.Label With {.Text = "فاصل مللي ثانية", .AutoSize = True}, aumetDelay,
    aumetImport, btnStop, btnLoad, aumetStatus
})
        aumetTabs = New System.Windows.Forms.TabControl With {.Dock = System.Windows.Forms.DockStyle.Fill, .RightToLeftLayout = True}
        ' CreateAumetTable makes the first column the primary key, so ProductId keys products,
        ' OfferId keys offers and EntityId keys distributors; the second array lists the Decimal
        ' columns.
        aumetProducts = CreateAumetTable({"ProductId", "الاسم كما ورد", "الشركة", "اسم عربي", "اسم إنجليزي", "كود دولي", "مادة فعالة", "صورة", "كاتجري", "موزع السعر", "بيان السعر"}, {"سعر بيع", "تكلفة"})
        aumetOffers = CreateAumetTable({"OfferId", "ProductId", "EntityId", "كود الموزع", "الصنف", "الموزع", "الصلاحية", "الخصومات", "البونص", "وقت الرصد"}, {"سعر الوحدة", "أفضل سعر معلن", "سعر الجمهور", "المخزون"})
        ' These two text columns are added after the table is created, so they come after the
        ' Decimal columns in the grid.
        aumetOffers.Columns.Add("ملاحظات القيم", GetType(String))
        aumetOffers.Columns.Add("آخر تحديث لدى أوميت", GetType(String))
        ' An empty numeric array leaves only the two text columns.
        aumetDistributors = CreateAumetTable({"EntityId", "الموزع"}, {})
        AddAumetGrid("الأصناف (بدون تكرار)", aumetProducts)
        AddAumetGrid("أسعار وخصومات الموزعين", aumetOffers)
        AddAumetGrid("الموزعون", aumetDistributors)
        ' The log page is added after the three grid pages, so the grids hold tab indexes 0 to 2.
        Dim logsPage As New System.Windows.Forms.TabPage("سجل الاستيراد")
        aumetLogs = New System.Windows.Forms.TextBox With {.Multiline = True, .ReadOnly = True, .Dock = System.Windows.Forms.DockStyle.Fill, .ScrollBars = System.Windows.Forms.ScrollBars.Both}
        logsPage.Controls.Add(aumetLogs)
        aumetTabs.TabPages.Add(logsPage)
        ' This runs after all the tables and tab pages exist and before the tab control is placed
        ' on tabMarkt.
        InitializeAumetPeriod()
        ' The same docking rule applies here: the Fill tab control goes in first, so it takes the
        ' space left by the Top toolbar and the Bottom progress panel.
        tabMarkt.Controls.Add(aumetTabs)
        tabMarkt.Controls.Add(toolbar)
        Dim progressPanel As New System.Windows.Forms.Panel With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 54}
        ' Maximum is 1000, so progress values are set on a 0 to 1000 scale.
        aumetProgress = New System.Windows.Forms.ProgressBar With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 18, .Maximum = 1000}
        aumetProgressText = New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Fill, .Text = "تقدم الاستيراد يظهر بعد أول استجابة من أوميت.", .TextAlign = Drawing.ContentAlignment.MiddleLeft}
        ' Inside the panel, the Fill label is added before the Bottom bar, so the bar sits at the
        ' bottom and the text fills the rest.
        progressPanel.Controls.Add(aumetProgressText)
        progressPanel.Controls.Add(aumetProgress)
        tabMarkt.Controls.Add(progressPanel)
        aumetCatalogButton = New System.Windows.Forms.Button With {.Text = "تحميل / تحديث كتالوج الأصناف", .AutoSize = True}
        toolbar.Controls.Add(aumetCatalogButton)
        aumetDistributorButton = New System.Windows.Forms.Button With {.Text = "تحميل / تحديث الموزعين فقط", .AutoSize = True}
        toolbar.Controls.Add(aumetDistributorButton)
        AddHandler aumetDistributorButton.Click, AddressOf ImportAumetDistributors
        ' The catalog button and aumetImport are both wired to ImportAumet, each passing itself as
        ' the sender.
        AddHandler aumetCatalogButton.Click, AddressOf ImportAumet
        AddHandler aumetImport.Click, AddressOf ImportAumet
        ' Stop only sets aumetStop; a running import sees the request wherever it reads that flag.
        AddHandler btnStop.Click, Sub(sender2 As Object, e2 As System.EventArgs) aumetStop = True
        AddHandler btnLoad.Click, AddressOf LoadSavedAumet
        Dim btnSearch As New System.Windows.Forms.Button With {.Text = "بحث", .AutoSize = True}
        aumetPrevious = New System.Windows.Forms.Button With {.Text = "السابق", .Enabled = False, .AutoSize = True}
        aumetNext = New System.Windows.Forms.Button With {.Text = "التالي", .Enabled = False, .AutoSize = True}
        toolbar.Controls.AddRange(New System.Windows.Forms.Control() {btnSearch, aumetPrevious, aumetNext})
        Dim btnToExcel As New System.Windows.Forms.Button With {.Text = "تصدير Excel", .AutoSize = True}
        toolbar.Controls.Add(btnToExcel)
        AddHandler btnToExcel.Click, AddressOf ExportAumetExcel
        ' The search button, Enter in aumetSearch and both paging buttons all reload through
        ' LoadSavedAumet with the current aumetOffset.
        AddHandler btnSearch.Click, AddressOf LoadSavedAumet
        AddHandler aumetSearch.KeyDown, Sub(senderKey As Object, args As System.Windows.Forms.KeyEventArgs)
                                            If args.KeyCode = System.Windows.Forms.Keys.Enter Then
                                                args.SuppressKeyPress = True
                                                ' Nothing and EventArgs.Empty fill the click-handler
                                                ' signature so the same method can be reused here.
                                                LoadSavedAumet(Nothing, EventArgs.Empty)
                                            End If
                                        End Sub
        AddHandler aumetPrevious.Click, Sub(sender2 As Object, e2 As System.EventArgs)
                                            ' This is the same guard as on the catalog tab: the
                                            ' offset never drops below 0, and at 0 Previous does
                                            ' nothing.
                                            If aumetOffset >= aumetPageSize Then
                                                aumetOffset -= aumetPageSize
                                                LoadSavedAumet(Nothing, EventArgs.Empty)
                                            End If
                                        End Sub
        AddHandler aumetNext.Click, Sub(sender2 As Object, e2 As System.EventArgs)
                                        aumetOffset += aumetPageSize
                                        LoadSavedAumet(Nothing, EventArgs.Empty)
                                    End Sub
        ' Changing the country, switching the inner tab or editing the search text clears the
        ' shown data and returns paging to the first page.
        AddHandler aumetCountry.ValueChanged, AddressOf ResetAumetBrowse
        AddHandler aumetTabs.SelectedIndexChanged, AddressOf ResetAumetBrowse
        AddHandler aumetSearch.TextChanged, AddressOf ResetAumetBrowse
        aumetStatus.Text = "اكتب البحث واضغط Enter، أو عرض المحفوظ. العرض 100 نتيجة في الصفحة."
        ' Closing the form also raises the stop flag, so a running import can end.
        AddHandler Me.FormClosing, Sub(sender2 As Object, e2 As System.Windows.Forms.FormClosingEventArgs) aumetStop = True
    End Sub

    Private Function CreateAumetTable(textColumns As String(),
                                      numericColumns As String()) As DataTable
        Dim result As New DataTable()
        For Each name As String In textColumns
            result.Columns.Add(name, GetType(String))
        Next
        For Each name As String In numericColumns
            result.Columns.Add(name, GetType(Decimal))
        Next
        ' Keying on the first column lets Rows.Find(id) locate rows, and adding a second row with
        ' the same key throws a ConstraintException.
        result.PrimaryKey = {result.Columns(0)}
        Return result
    End Function

    Private Sub AddAumetGrid(title As String, table As DataTable)
        Dim page As New TabPage(title)
        Dim grid As New DataGridView With {
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .ReadOnly = True,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells,
            .DataSource = table
        }
        ' The lambda captures this grid and table, so each grid's double-click passes its own pair
        ' to OpenAumetProduct.
        AddHandler grid.CellDoubleClick, Sub(sender2 As Object, e2 As DataGridViewCellEventArgs) OpenAumetProduct(grid, table, e2)
        ' Tag holds the bound table, so code that walks aumetGrids can reach each grid's data.
        grid.Tag = table
        aumetGrids.Add(grid)
        page.Controls.Add(grid)
        aumetTabs.TabPages.Add(page)
    End Sub

    Private Function AumetRoot() As String
        Return AumetCatalogStore.CatalogFolder()
    End Function

    Private Sub ResetAumetBrowse(sender As System.Object, e As System.EventArgs)
        aumetOffset = 0
        For Each table In {aumetProducts, aumetOffers, aumetDistributors}
            ' Clear removes rows only, so the API.* columns added by AddAllAumetFields stay in the
            ' tables.
            table.Clear()
        Next
        aumetRaw.Clear()
        ' Both paging buttons stay disabled until a new load.
        aumetNext.Enabled = False
        aumetPrevious.Enabled = False
        aumetStatus.Text = "اضغط بحث أو عرض المحفوظ لعرض 100 نتيجة."
    End Sub

    ''' <summary>
    ''' Reads a value by JSON path through SelectToken, so "label.name" or "entity.name" reach
    ''' nested fields; missing or null gives "", containers give compact JSON, and scalars go
    ''' through the string conversion, e.g. the number 12.5 gives "12.5".
    ''' </summary>
    Private Shared Function ProductText(item As JToken, path As String) As String
        Dim token = item.SelectToken(path)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return ""
        If TypeOf token Is JContainer Then Return token.ToString(Newtonsoft.Json.Formatting.None)
        Return CType(token, String)
    End Function

    Private Shared Sub FillAumetProduct(table As DataTable,
                                        id As String,
                                        item As JToken,
                                        offer As JObject)
        ' The row with this id is looked up by primary key, and its text and price columns are
        ' filled in place.
        Dim row = table.Rows.Find(id)
        Dim labels = TryCast(item("labels"), JArray)
        Dim names As New List(Of String)
        ' Every name in the labels array plus the top-level label.name is collected first, then
        ' split by script.
        If labels IsNot Nothing Then
            For Each label In labels
                Dim labelName = ProductText(label, "name")
                If labelName <> "" Then names.Add(labelName)
            Next
        End If
        names.Add(ProductText(item, "label.name"))

        ' A name with any Arabic letter (block U+0600 to U+06FF) goes to the Arabic column, and
        ' the English column takes names with a Latin letter and no Arabic one. Mixed names land
        ' only in Arabic, names with neither (such as "" or digits) are dropped, and Distinct
        ' collapses repeats, e.g. "Abc" from two labels and label.name shows once.
        row("اسم عربي") = String.Join(" / ",
            names.Where(Function(n) Regex.IsMatch(n, "[\u0600-\u06FF]")).Distinct())
        row("اسم إنجليزي") = String.Join(" / ",
            names.Where(Function(n) Regex.IsMatch(n, "[A-Za-z]") AndAlso
                                    Not Regex.IsMatch(n, "[\u0600-\u06FF]")).Distinct())
        row("كود دولي") = ProductText(item, "bar_code")
        row("مادة فعالة") = ProductText(item, "active_ingredient")
        ' An empty ingredients array serializes through ProductText as "[]", so it counts as
        ' missing and scientific_name is used instead.
        If CStr(row("مادة فعالة")) = "[]" OrElse CStr(row("مادة فعالة")) = "" Then
            row("مادة فعالة") = ProductText(item, "scientific_name")
        End If
        row("صورة") = ProductText(item, "image")
        Dim categories = TryCast(item("categories"), JArray)
        ' Category names are joined with " / ", and a missing categories array gives "".
        row("كاتجري") = If(categories IsNot Nothing,
            String.Join(" / ", categories.Select(Function(c) ProductText(c, "category_name"))),
            "")
        ' This note text is the same fixed sentence for every row.
        row("بيان السعر") = "أقل سعر وحدة موجب لعرض متاح بالمخزون؛ سعر البيع من نفس العرض. " &
                             "راجع العبوة وشروط الموزع."
        Dim price As Decimal
        ' With no offer, the price and distributor columns keep their previous values; each price
        ' is written only when TryNumber succeeds, so an unparsable value leaves its cell
        ' unchanged.
        If offer IsNot Nothing Then
            ' unit_price fills the cost column, and retail_selling_price fills the sale-price
            ' column on the next line.
            If AumetCatalogStore.TryNumber(ProductText(offer, "unit_price"), price) Then row("تكلفة") = price
            If AumetCatalogStore.TryNumber(ProductText(offer, "retail_selling_price"), price) Then row("سعر بيع") = price
            row("موزع السعر") = ProductText(offer, "entity.name")
        End If
    End Sub

    ''' <summary>
    ''' Copies every top-level field of source into a column named "API." plus the field name,
    ''' adding each String column the first time that field appears, so the schema grows with the
    ''' fields seen.
    ''' </summary>
    Private Sub AddAllAumetFields(table As DataTable, id As String, source As JToken)
        ' Arrays and scalar sources are skipped.
        If Not TypeOf source Is JObject Then Return
        Dim row = table.Rows.Find(id)
        For Each field In DirectCast(source, JObject).Properties()
            Dim columnName = "API." & field.Name
            If Not table.Columns.Contains(columnName) Then table.Columns.Add(columnName, GetType(String))
            ' Values are stored as compact JSON text and JSON null becomes DBNull; string values
            ' keep their JSON quotes, e.g. "name": "x" stores "x" with quotes, while 5 stores 5.
            row(columnName) = If(field.Value.Type <> JTokenType.Null, field.Value.ToString(Newtonsoft.Json.Formatting.None), DBNull.Value)
        Next
    End Sub

    Private Function AumetFolder() As String
        ' For example, country 32 gives a "country-32" folder under the catalog root, and
        ' InvariantCulture keeps the digits plain.
        Return IO.Path.Combine(AumetRoot(), "country-" & Convert.ToInt32(aumetCountry.Value).ToString(System.Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Works like ProductText but returns Nothing instead of "" for missing or null values, so
    ''' callers can tell absence apart from an empty string.
    ''' </summary>
    Private Shared Function AumetText(item As JToken,
                                      path As String) As String
        Dim token = item.SelectToken(path)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
        If TypeOf token Is JContainer Then Return token.ToString(Newtonsoft.Json.Formatting.None)
        Return CType(token, String)
    End Function

#End Region
End Class
