' Loads the product rows for the chosen scope off the UI thread and shows them in a filtered grid.
' Rows can be linked to catalog products in four ways: automatically from the local index
' (optionally falling back to an online search), by hand through the picker dialog, in bulk with
' the accept/exclude/unlink buttons, or from a barcode links file. The catalog index is a task
' held in a shared field, and each panel copies its result into its own index field. DropIndex
' clears both after the catalog changes, so the next EnsureIndexAsync rebuilds it. The cts field
' doubles as a busy flag: the download and auto-link runs create it, the Stop button cancels it,
' their Finally blocks dispose and clear it, and several entry points return early while it is
' set. Each grid row carries its AumetLinkRow in Tag, which is how RefreshRow and SelectedRows map
' grid rows back to data.
Imports System.Globalization
Imports System.IO
Imports System.Threading

''' <summary>
''' Aumet product-linking tab.
''' Loads the products for the selected scope, auto-links the unlinked ones from the local
''' Aumet catalog (with an optional online search), and shows everything in a grid with
''' states — double-click a row to pick another match.
''' The local catalog index is read once, off the UI thread, and shared between every
''' instance of the panel for the life of the process.
''' </summary>
Partial Public Class AumetProductLinkPanel

    ''' <summary>
    ''' The full list for the current scope, independent of the state and search filters. The grid
    ''' shows a filtered subset of it, but the summary counts every entry. LoadRowsAsync replaces
    ''' the list as a whole.
    ''' </summary>
    Private rows As New List(Of AumetLinkRow)
    ''' <summary>
    ''' This panel's copy of the shared index. It is Nothing until EnsureIndexAsync completes and
    ''' again after DropIndex. While it is Nothing, WriteRow leaves the catalog detail columns
    ''' blank.
    ''' </summary>
    Private index As AumetCatalogIndex
    ''' <summary>
    ''' Non-Nothing only while a catalog download or an auto-link run is in progress. Other actions
    ''' test it to avoid starting while one of those is running, and the Stop button cancels it.
    ''' </summary>
    Private cts As CancellationTokenSource
    ''' <summary>
    ''' Keeps the startup work in the Load handler from running more than once if Load fires again.
    ''' </summary>
    Private loaded As Boolean

    ''' <summary>
    ''' Shared by every instance of the panel. A task that is still running or has completed is
    ''' handed to all callers, so the index is read once. A faulted or canceled task is replaced on
    ''' the next request, so a failed read can be retried.
    ''' </summary>
    Private Shared sharedIndex As Task(Of AumetCatalogIndex)

    Public Sub New()
        Me.Dock = DockStyle.Fill
        Me.RightToLeft = RightToLeft.Yes
        Me.Font = New Font("Tahoma", 9.0!)

        ' The position of each scope entry is the scopeIndex that LoadRowsAsync passes to
        ' LoadRows, so the order matters.
        cboScope.Items.AddRange(New Object() {"الأصناف اللي اتشرت قبل كده", "اللي اتشرت أو اتباعت", "كل الأصناف"})
        cboScope.SelectedIndex = 0
        ' The order here must match the Case numbers in RowVisible: 0 all, 1 not linked, 2 review,
        ' 3 linked, 4 excluded.
        cboState.Items.AddRange(New Object() {"الكل", "مش مربوط", "محتاج مراجعة", "مربوط", "مش على أوميت"})
        cboState.SelectedIndex = 0

        Dim filterBar As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True,
            .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = True,
            .Padding = New Padding(4, 3, 4, 2), .BackColor = Color.WhiteSmoke}
        filterBar.Controls.Add(New Label() With {.Text = "الأصناف:", .AutoSize = True, .Margin = New Padding(4, 7, 2, 0)})
        filterBar.Controls.Add(cboScope)
        ' Each button runs its action through a lambda. The Async Sub handlers run fire-and-forget
        ' and report their outcome through lblProgress or message boxes.
        filterBar.Controls.Add(NewButton("تحميل", 70, Color.RoyalBlue, Sub() LoadRowsAsync()))
        filterBar.Controls.Add(New Label() With {.Text = "الحالة:", .AutoSize = True, .Margin = New Padding(10, 7, 2, 0)})
        filterBar.Controls.Add(cboState)
        filterBar.Controls.Add(New Label() With {.Text = "بحث:", .AutoSize = True, .Margin = New Padding(10, 7, 2, 0)})
        filterBar.Controls.Add(txtSearch)
        ' btnRun and btnCatalog are kept in fields because the download and auto-link runs disable
        ' them, and ShowCatalogInfo changes the catalog button's caption.
        btnRun = NewButton("ربط تلقائي للمش مربوط", 160, Color.DarkOrange, Sub() RunAutoLinkAsync(False))
        filterBar.Controls.Add(btnRun)
        filterBar.Controls.Add(chkOnline)
        filterBar.Controls.Add(NewButton("اعتماد المقترح للمحدد", 150, Color.SeaGreen, Sub() AcceptSelected()))
        filterBar.Controls.Add(NewButton("مش على أوميت", 105, Color.Firebrick, Sub() ExcludeSelected()))
        filterBar.Controls.Add(NewButton("إلغاء الربط", 85, Color.DimGray, Sub() UnlinkSelected()))
        filterBar.Controls.Add(NewButton("أصناف أوميت الجديدة", 140, Color.Teal, Sub() ShowNewAumetProducts()))

        btnCatalog = NewButton("تحميل كتالوج أوميت", 190, Color.FromArgb(31, 95, 173), Sub() DownloadCatalogAsync())
        filterBar.Controls.Add(btnCatalog)
        filterBar.Controls.Add(NewButton("حفظ الكتالوج في ملف", 135, Color.SlateGray, Sub() ExportCatalogAsync()))
        filterBar.Controls.Add(NewButton("تحميل الكتالوج من ملف", 140, Color.SlateGray, Sub() ImportCatalogAsync()))
        filterBar.Controls.Add(NewButton("البيانات المتاحة في الكتالوج", 175, Color.SlateGray, Sub() ShowCoverageAsync()))
        filterBar.Controls.Add(NewButton("حفظ الربط في ملف", 120, Color.SlateGray, Sub() ExportLinksAsync()))
        filterBar.Controls.Add(NewButton("ربط من ملف (بالباركود)", 150, Color.SlateGray, Sub() ImportLinksAsync()))
        filterBar.Controls.Add(lblCatalog)
        filterBar.Controls.Add(lblSummary)

        Dim bottomBar As New TableLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 30,
            .ColumnCount = 3, .Padding = New Padding(4, 2, 4, 2)}
        bottomBar.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        bottomBar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 260.0!))
        bottomBar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80.0!))
        ' Cancels whichever job currently owns cts. The null-conditional call does nothing when no
        ' job is running.
        btnStop = NewButton("إيقاف", 75, Color.Firebrick, Sub() cts?.Cancel())
        btnStop.Dock = DockStyle.Fill
        btnStop.Enabled = False
        bottomBar.Controls.Add(lblProgress, 0, 0)
        bottomBar.Controls.Add(progress, 1, 0)
        bottomBar.Controls.Add(btnStop, 2, 0)

        SetupGrid()

        ' WinForms docks controls in reverse z-order. Bringing the grid to the front makes it the
        ' last one laid out, so its Fill docking takes only the space the top and bottom bars
        ' leave.
        Me.Controls.Add(grid)
        Me.Controls.Add(filterBar)
        Me.Controls.Add(bottomBar)
        grid.BringToFront()

        ' A state change refilters at once, whereas the search box refilters only on Enter, so
        ' typing does not rebuild the grid on every key.
        AddHandler cboState.SelectedIndexChanged, Sub() FillGrid()
        AddHandler txtSearch.KeyDown, Sub(s As Object, e As KeyEventArgs)
                                          If e.KeyCode = Keys.Return Then
                                              ' Suppressing the key press keeps the Enter key from
                                              ' also being processed as a normal key press by the
                                              ' text box.
                                              e.SuppressKeyPress = True
                                              FillGrid()
                                          End If
                                      End Sub
        ' These three start concurrently. If the index arrives after the rows,
        ' LoadIndexInBackground refills the grid so the catalog detail columns get populated.
        AddHandler Load, Sub()
                             If Not loaded Then
                                 loaded = True
                                 ShowCatalogInfo()
                                 LoadRowsAsync()
                                 LoadIndexInBackground()
                             End If
                         End Sub
        AddHandler grid.CellDoubleClick, AddressOf OnRowDoubleClick
    End Sub

    ''' <summary>
    ''' Wraps the action in a Click handler that ignores sender and event args, so callers can pass
    ''' parameterless lambdas.
    ''' </summary>
    Private Shared Function NewButton(caption As String, width As Integer, back As Color,
                                      action As Action) As Button
        Dim b As New Button() With {.Text = caption, .Width = width, .Height = 27,
            .BackColor = back, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat,
            .Margin = New Padding(3, 2, 3, 2)}
        AddHandler b.Click, Sub() action.Invoke()
        Return b
    End Function

    Private Sub SetupGrid()
        grid.Dock = DockStyle.Fill
        ' The grid is read-only; every change goes through the picker dialog or the action
        ' buttons.
        grid.ReadOnly = True
        grid.AllowUserToAddRows = False
        grid.AllowUserToDeleteRows = False
        grid.AllowUserToOrderColumns = True
        grid.RowHeadersVisible = False
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.MultiSelect = True
        grid.BackgroundColor = Color.White
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9.0!, FontStyle.Bold)
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grid.ColumnHeadersHeight = 32
        grid.RowTemplate.Height = 23
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        ' Each entry is column name, header text and fill weight, the last parsed with CSng.
        ' WriteRow looks the columns up by these names, so renaming one here breaks WriteRow.
        Dim cols As String()() = {
            New String() {"colCode", "الكود", "60"},
            New String() {"colName", "الصنف عندنا", "230"},
            New String() {"colBarcode", "الباركود", "95"},
            New String() {"colPrice", "سعر البيع", "60"},
            New String() {"colLast", "آخر شراء", "75"},
            New String() {"colState", "الحالة", "95"},
            New String() {"colAumet", "صنف أوميت (دبل كليك للتغيير)", "230"},
            New String() {"colAumetPrice", "سعر أوميت", "65"},
            New String() {"colScore", "التشابه", "50"},
            New String() {"colAumetId", "رقم أوميت", "65"},
            New String() {"colAumetBarcode", "باركود أوميت", "95"},
            New String() {"colAumetEn", "الاسم الإنجليزي (أوميت)", "180"},
            New String() {"colCategory", "التصنيف (أوميت)", "130"},
            New String() {"colScientific", "المادة الفعالة", "120"},
            New String() {"colManufacturer", "الشركة", "100"},
            New String() {"colKind", "النوع", "70"}}
        For Each c In cols
            grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = c(0), .HeaderText = c(1),
                .FillWeight = CSng(c(2)), .MinimumWidth = 45,
                .SortMode = DataGridViewColumnSortMode.Automatic})
        Next
        GridLayoutStore.Attach(grid, "AumetProductLinkPanel.grid", Nothing)
    End Sub

    ' ===================== Loading =====================

    Private Async Sub LoadRowsAsync()
        ' Returns while a download or auto-link run holds cts, so the row list that a running job
        ' is updating is not swapped out underneath it.
        If cts IsNot Nothing Then Return
        lblProgress.Text = "جاري تحميل الأصناف…"
        ' The scope is read on the UI thread before Task.Run, because the worker must not touch
        ' controls.
        Dim scopeIndex = cboScope.SelectedIndex
        Try
            ' On failure rows keeps its previous contents and only the progress label changes.
            rows = Await Task.Run(Function() AumetProductLinking.LoadRows(scopeIndex))
            FillGrid()
            lblProgress.Text = String.Format("{0:N0} صنف. ""ربط تلقائي"" بيربط المش مربوط من كتالوج أوميت اللي على الجهاز.", rows.Count)
        Catch ex As Exception
            lblProgress.Text = "تعذر التحميل: " & ex.Message
        End Try
    End Sub

    ''' <summary>One-time load of the local catalog index (shared across all panels).</summary>
    Private Shared Function LoadSharedIndex() As Task(Of AumetCatalogIndex)
        ' LoadSharedIndex is only called from EnsureIndexAsync on the UI thread, so callers that
        ' arrive while the load is pending await the same task.
        If sharedIndex Is Nothing OrElse sharedIndex.IsFaulted OrElse sharedIndex.IsCanceled Then
            sharedIndex = Task.Run(Function()
                                       Dim dbPath = AumetCatalogStore.DefaultDatabasePath()
                                       ' A missing database file yields an empty index rather than
                                       ' an error. EnsureIndexAsync then reports the empty
                                       ' catalog, and RunAutoLinkAsync refuses to run unless
                                       ' online search is on.
                                       If Not File.Exists(dbPath) Then Return New AumetCatalogIndex(New List(Of AumetCatalogProduct))
                                       Using store = AumetCatalogStore.OpenShared(dbPath, 60)
                                           Return New AumetCatalogIndex(store.ReadProductsForLinking(32))
                                       End Using
                                   End Function)
        End If
        Return sharedIndex
    End Function

    ''' <summary>Ensures the local index is in memory (waits for the background load if needed).</summary>
    Private Async Function EnsureIndexAsync() As Task(Of Boolean)
        ' Fast path once this panel has its copy. It stays set until DropIndex clears it.
        If index IsNot Nothing Then Return True
        Dim t = LoadSharedIndex()
        ' The waiting message is shown only when the shared load is still running.
        If Not t.IsCompleted Then lblProgress.Text = "جاري قراية كتالوج أوميت من الجهاز (مرة واحدة بس كل ما البرنامج يفتح)…"
        Try
            index = Await t
            ' The ready message replaces only the waiting text, so a message written by another
            ' action in the meantime is not overwritten.
            If lblProgress.Text.StartsWith("جاري قراية كتالوج أوميت") Then lblProgress.Text = String.Format("كتالوج أوميت جاهز: {0:N0} صنف.", index.Products.Count)
            ' An empty catalog still returns True, so callers decide for themselves whether an
            ' empty index is usable.
            If index.Products.Count = 0 Then lblProgress.Text = "كتالوج أوميت مش متحمّل على الجهاز. حمّله من تاب ""online"" (تحميل / تحديث كتالوج الأصناف)، أو فعّل ""دوّر أونلاين""."
            Return True
        Catch ex As Exception
            lblProgress.Text = "تعذر قراية كتالوج أوميت: " & ex.Message
            Return False
        End Try
    End Function

    ' ===================== Grid filling =====================

    Private Shared Function StateColor(state As String) As Color
        ' "auto" and "confirmed" share one color. Any other value, including "" and "none", falls
        ' to the not-linked color.
        Select Case state
            Case "auto", "confirmed" : Return Color.FromArgb(222, 244, 222)   ' green
            Case "review" : Return Color.FromArgb(255, 241, 204)              ' yellow
            Case "excluded" : Return Color.FromArgb(238, 238, 238)            ' grey
            Case Else : Return Color.FromArgb(251, 226, 226)                  ' red (not linked)
        End Select
    End Function

    ''' <summary>
    ''' State index 1 accepts both "" and "none", index 3 accepts both "auto" and "confirmed", and
    ''' index 0 applies no state filter.
    ''' </summary>
    Private Function RowVisible(row As AumetLinkRow) As Boolean
        Select Case cboState.SelectedIndex
            Case 1 : If row.State <> "" AndAlso row.State <> "none" Then Return False
            Case 2 : If row.State <> "review" Then Return False
            Case 3 : If row.State <> "auto" AndAlso row.State <> "confirmed" Then Return False
            Case 4 : If row.State <> "excluded" Then Return False
        End Select
        Dim q = txtSearch.Text.Trim()
        If q = "" Then Return True
        ' The fields are joined with spaces and searched as a single substring, ignoring case
        ' under the current culture. A query can therefore span the end of one field and the start
        ' of the next, for example the last word of Name followed by the first word of NameAr.
        Return (row.Name & " " & row.NameAr & " " & row.Code & " " & row.Barcode & " " & row.AumetName).IndexOf(q, StringComparison.CurrentCultureIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Rebuilds every grid row from rows rather than updating in place, so the current selection is
    ''' lost. The rows are collected first and added in a single AddRange.
    ''' </summary>
    Private Sub FillGrid()
        grid.SuspendLayout()
        grid.Rows.Clear()
        Dim list As New List(Of DataGridViewRow)()
        For Each row In rows
            If Not RowVisible(row) Then Continue For
            Dim r As New DataGridViewRow()
            r.CreateCells(grid)
            ' Tag is the link back to the data object that RefreshRow and SelectedRows depend on.
            r.Tag = row
            WriteRow(r, row)
            list.Add(r)
        Next
        grid.Rows.AddRange(list.ToArray())
        grid.ResumeLayout()
        UpdateSummary()
    End Sub

    Private Sub WriteRow(r As DataGridViewRow, row As AumetLinkRow)
        r.Cells(grid.Columns("colCode").Index).Value = row.Code
        r.Cells(grid.Columns("colName").Index).Value = If(row.Name <> "", row.Name, row.NameAr)
        r.Cells(grid.Columns("colBarcode").Index).Value = row.Barcode
        ' Prices use the invariant "0.##" format: 12.5 shows as "12.5", 12 as "12", and 3.456 as
        ' "3.46".
        r.Cells(grid.Columns("colPrice").Index).Value = row.SellingPrice.ToString("0.##", CultureInfo.InvariantCulture)
        r.Cells(grid.Columns("colLast").Index).Value = If(row.LastPurchase.HasValue, row.LastPurchase.Value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), "")
        r.Cells(grid.Columns("colState").Index).Value = row.StateText
        r.Cells(grid.Columns("colState").Index).Style.BackColor = StateColor(row.State)
        r.Cells(grid.Columns("colAumet").Index).Value = row.AumetName
        r.Cells(grid.Columns("colAumetPrice").Index).Value = If(row.AumetPrice.HasValue, row.AumetPrice.Value.ToString("0.##", CultureInfo.InvariantCulture), "")
        ' Score is a fraction shown as a whole percent, so 0.873 shows as "87%". It is blank when
        ' there is no linked product or the row is excluded.
        r.Cells(grid.Columns("colScore").Index).Value = If(row.AumetProductId <> "" AndAlso row.State <> "excluded",
            (row.Score * 100).ToString("0", CultureInfo.InvariantCulture) & "%", "")
        ' Aumet-side detail
        r.Cells(grid.Columns("colAumetId").Index).Value = row.AumetProductId
        r.Cells(grid.Columns("colAumetBarcode").Index).Value = row.AumetBarcode
        ' The English name, category, active ingredient, manufacturer and kind come from the index
        ' by product id. They stay blank until the index is loaded and the grid is refilled.
        Dim cp As AumetCatalogProduct = If(index IsNot Nothing AndAlso row.AumetProductId <> "", index.Find(row.AumetProductId), Nothing)
        r.Cells(grid.Columns("colAumetEn").Index).Value = If(cp Is Nothing, "", cp.NameEn)
        r.Cells(grid.Columns("colCategory").Index).Value = If(cp Is Nothing, "", cp.Category)
        r.Cells(grid.Columns("colScientific").Index).Value = If(cp Is Nothing, "", cp.ScientificName)
        r.Cells(grid.Columns("colManufacturer").Index).Value = If(cp Is Nothing, "", cp.Manufacturer)
        r.Cells(grid.Columns("colKind").Index).Value = If(cp Is Nothing, "", If(cp.IsMedicine, "دواء", "غير دوائي") & If(cp.IsCold, " · مبرد", ""))
    End Sub

    ''' <summary>
    ''' Finds the grid row by reference through Tag. A row hidden by the filter is not written, but
    ''' the summary is still recounted. A visible row that no longer matches the filter stays shown
    ''' until the next FillGrid.
    ''' </summary>
    Private Sub RefreshRow(row As AumetLinkRow)
        For Each r As DataGridViewRow In grid.Rows
            If ReferenceEquals(r.Tag, row) Then WriteRow(r, row) : Exit For
        Next
        UpdateSummary()
    End Sub

    Private Sub UpdateSummary()
        ' The counts cover all rows, not just the visible ones.
        Dim auto As Integer = rows.Where(Function(r) r.State = "auto" OrElse r.State = "confirmed").Count()
        Dim review As Integer = rows.Where(Function(r) r.State = "review").Count()
        Dim excluded As Integer = rows.Where(Function(r) r.State = "excluded").Count()
        ' "Not linked" is derived as the total minus the other three counts, so it includes "",
        ' "none" and any unrecognized state. For example, 100 rows with 60 linked, 10 under review
        ' and 5 excluded gives 25 not linked.
        lblSummary.Text = String.Format("الإجمالي {0:N0} · مربوط {1:N0} · مراجعة {2:N0} · مش مربوط {3:N0} · مش على أوميت {4:N0}",
                                        rows.Count, auto, review, rows.Count - auto - review - excluded, excluded)
    End Sub

    ''' <summary>
    ''' Grid rows whose Tag is not an AumetLinkRow are dropped.
    ''' </summary>
    Private Function SelectedRows() As List(Of AumetLinkRow)
        Return grid.SelectedRows.Cast(Of DataGridViewRow)() _
            .Select(Function(r) TryCast(r.Tag, AumetLinkRow)).Where(Function(r) r IsNot Nothing).ToList()
    End Function

    ' ===================== Single action =====================

    Private Sub OnRowDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
        ' Header clicks come in with RowIndex -1. Editing is blocked while a job holds cts.
        If e.RowIndex < 0 OrElse cts IsNot Nothing Then Return
        Dim row = TryCast(grid.Rows(e.RowIndex).Tag, AumetLinkRow)
        If row Is Nothing Then Return
        ' Offer the current link first, then the other candidates.
        Dim candidates As New List(Of AumetScoredCandidate)()
        ' The current link is rebuilt as a candidate from the row's own fields, and any
        ' alternative with the same id is filtered out so it is not listed twice.
        If row.AumetProductId <> "" Then candidates.Add(New AumetScoredCandidate() With {.ProductId = row.AumetProductId, .Name = row.AumetName, .Price = row.AumetPrice, .Score = row.Score})
        candidates.AddRange(row.Alternatives.Where(Function(a) a.ProductId <> row.AumetProductId))
        Using picker As New AumetMatchPicker(row.Code, If(row.Name <> "", row.Name, row.NameAr), row.SellingPrice, candidates)
            ' Cancelling the dialog leaves the row unchanged.
            If picker.ShowDialog(Me.FindForm()) <> DialogResult.OK Then Return
            Try
                ' Excluding takes precedence over a chosen candidate. A manual choice is stored
                ' with score 1.0, which shows as "100%".
                If picker.MarkExcluded Then
                    AumetProductLinking.Apply(row, New AumetMatchResult() With {.State = "excluded", .Method = "manual"}, index)
                ElseIf picker.Choice IsNot Nothing Then
                    AumetProductLinking.Apply(row, New AumetMatchResult() With {.State = "confirmed",
                        .ProductId = picker.Choice.ProductId, .ProductName = picker.Choice.Name,
                        .ProductPrice = picker.Choice.Price, .Score = 1.0, .Method = "manual"}, index)
                End If
                RefreshRow(row)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ربط الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Only rows under review that already carry a proposal qualify. Their score and alternatives
    ''' are kept, and the method is recorded as "accepted".
    ''' </summary>
    Private Sub AcceptSelected()
        Dim targets As List(Of AumetLinkRow) = SelectedRows().Where(
            Function(r) r.State = "review" AndAlso r.AumetProductId <> "").ToList()
        If targets.Count = 0 Then
            MessageBox.Show("حدد صفوف ""محتاج مراجعة"" الأول.", "ربط الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' An exception stops the loop. Rows processed before it stay applied and refreshed.
        Try
            For Each row In targets
                AumetProductLinking.Apply(row, New AumetMatchResult() With {.State = "confirmed",
                    .ProductId = row.AumetProductId, .ProductName = row.AumetName,
                    .ProductPrice = row.AumetPrice, .Score = row.Score, .Method = "accepted",
                    .Alternatives = row.Alternatives}, index)
                RefreshRow(row)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ربط الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ExcludeSelected()
        ' Every selected row is excluded whatever its current state, including rows that are
        ' already linked.
        Dim targets As List(Of AumetLinkRow) = SelectedRows()
        If targets.Count = 0 Then Return
        If MessageBox.Show(String.Format("تعليم {0} صنف إنهم مش موجودين على أوميت؟ مش هيتدوّر عليهم تاني.", targets.Count),
                           "ربط الأصناف", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            For Each row In targets
                AumetProductLinking.Apply(row, New AumetMatchResult() With {.State = "excluded", .Method = "manual"}, index)
                RefreshRow(row)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ربط الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub UnlinkSelected()
        ' Rows in state "" are skipped, but "none" rows pass this filter.
        Dim targets As List(Of AumetLinkRow) = SelectedRows().Where(Function(r) r.State <> "").ToList()
        If targets.Count = 0 Then Return
        If MessageBox.Show(String.Format("إلغاء ربط {0} صنف؟", targets.Count),
                           "ربط الأصناف", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            For Each row In targets
                ' The stored mapping is removed before the in-memory fields are cleared. If Remove
                ' throws, this row keeps its link and the loop stops.
                AumetProductMapStore.Remove(row.ProductId)
                row.State = "" : row.AumetProductId = "" : row.AumetName = ""
                row.AumetBarcode = "" : row.AumetPrice = Nothing
                row.Score = 0 : row.Alternatives = New List(Of AumetScoredCandidate)()
                RefreshRow(row)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ربط الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Async Sub ShowNewAumetProducts()
        If Not Await EnsureIndexAsync() Then Return
        ' Collects the ids linked in the currently loaded rows, compared ordinally. Links from
        ' rows outside the current scope are not in this set.
        Dim mapped = New HashSet(Of String)(
            rows.Select(Function(r) r.AumetProductId).Where(Function(id) id <> ""), StringComparer.Ordinal)
        Using newProductsForm As New frmAumetNewProducts(index.Products, mapped)
            newProductsForm.ShowDialog(Me.FindForm())
        End Using
    End Sub

    ' ===================== Catalog download =====================

    Private Async Sub ShowCatalogInfo()
        Try
            ' The path lookup and the stats read run off the UI thread.
            Dim dbPath = Await Task.Run(Function() AumetCatalogStore.DefaultDatabasePath())
            If Not File.Exists(dbPath) Then
                lblCatalog.Text = "كتالوج أوميت: مش متحمّل على الجهاز"
                lblCatalog.ForeColor = Color.Firebrick
                Return
            End If
            lblCatalog.Text = "كتالوج أوميت: جاري القراية…"
            ' updatedAt is captured by the lambda and filled ByRef by CatalogStats, so it holds
            ' the value once the Await returns.
            Dim updatedAt As Nullable(Of DateTime) = Nothing
            Dim total As Integer = Await Task.Run(Function()
                                                      Using store = AumetCatalogStore.OpenShared(dbPath, 30)
                                                          Return store.CatalogStats(32, updatedAt)
                                                      End Using
                                                  End Function)
            ' The panel may have been disposed while the stats were being read.
            If IsDisposed Then Return
            lblCatalog.Text = String.Format("كتالوج أوميت على الجهاز: {0:N0} صنف{1}", total,
                If(updatedAt.HasValue, " · آخر تحديث " & updatedAt.Value.ToString("dd/MM/yyyy HH:mm", CultureInfo.InvariantCulture), ""))
            ' Gray means a non-empty catalog updated within the last 7 days; anything else is
            ' orange. For example, a catalog last updated 10 days ago shows orange.
            lblCatalog.ForeColor = If(total <> 0 AndAlso updatedAt.HasValue AndAlso updatedAt.Value >= DateTime.Now.AddDays(-7), Color.DimGray, Color.DarkOrange)
            btnCatalog.Text = If(total > 0, "تحديث كتالوج أوميت والأسعار", "تحميل كتالوج أوميت")
        Catch ex As Exception
            ' A failure whose message contains "locked" is reported as the catalog being busy in
            ' another screen rather than shown raw.
            If ex.Message.IndexOf("locked", StringComparison.OrdinalIgnoreCase) >= 0 Then
                lblCatalog.Text = "كتالوج أوميت مشغول دلوقتي بشاشة تانية (زي تاب تغيّر الأسعار أول مرة). استنى شوية ودوس تحميل تاني."
                btnCatalog.Text = "تحديث كتالوج أوميت والأسعار"
            Else
                lblCatalog.Text = "كتالوج أوميت: " & ex.Message
            End If
        End Try
    End Sub

    Private Async Sub DownloadCatalogAsync()
        ' Takes the busy flag, so auto-link, import and row reloads are held off until the Finally
        ' block releases it.
        If cts IsNot Nothing Then Return
        cts = New CancellationTokenSource()
        Dim token = cts.Token
        btnCatalog.Enabled = False
        btnRun.Enabled = False
        btnStop.Enabled = True
        Dim downloadedTotal As Integer = 0
        Dim changed As Integer = 0
        Dim repriced As Integer = 0
        Dim newProducts As Integer = 0
        lblProgress.Text = "جاري تجهيز تحديث الكتالوج…"
        progress.Style = ProgressBarStyle.Continuous
        progress.Value = 0
        Dim databasePath = Await Task.Run(Function() AumetCatalogStore.DefaultDatabasePath())

        ' Estimate the page count from the size of the local catalog.
        Dim expectedPages As Integer = Await Task.Run(Function()
                                                          Try
                                                              If Not File.Exists(databasePath) Then Return 50
                                                              Dim stale As Nullable(Of DateTime) = Nothing
                                                              Using probe = AumetCatalogStore.OpenShared(databasePath, 10)
                                                                  Return Math.Max(1, CInt(Math.Ceiling(probe.CatalogStats(32, stale) / 1000.0)) + 1)
                                                              End Using
                                                          Catch
                                                              Return 50
                                                          End Try
                                                      End Function)
        progress.Style = ProgressBarStyle.Continuous
        progress.Minimum = 0
        progress.Maximum = expectedPages
        progress.Value = 0

        Try
            lblProgress.Text = "جاري الدخول لأوميت…"
            Using client = Await AumetNativeClient.ConnectAsync(token)
                Dim page As Integer = 1
                Dim totalPages As Integer = 0
                ' The loop ends on an empty data page, on reaching the server-reported page count,
                ' on cancellation, or on an error.
                While True
                    token.ThrowIfCancellationRequested()
                    ' The percent is based on completed pages, (page - 1) out of the maximum. The
                    ' extra suffix is shown while the page count is still only an estimate.
                    lblProgress.Text = String.Format(
                        "كتالوج أوميت: صفحة {0} من {1}{2} ({3}%) · اتحمّل {4:N0} صنف · جديد {5:N0} · اتغير {6:N0} · سعر اتغير {7:N0}",
                        page, progress.Maximum, If(totalPages > 0, "", " تقريباً"), CInt(100 * (page - 1) / Math.Max(1, progress.Maximum)),
                        downloadedTotal, newProducts, changed, repriced)
                    Dim response = Await client.CatalogPageAsync(page, token)
                    Dim data = DirectCast(response("data"), Newtonsoft.Json.Linq.JArray)
                    If data.Count = 0 Then Exit While
                    ' Adds a UTC timestamp in round-trip "o" format to the response before it is
                    ' saved.
                    response("fenvizo_collected_at") = DateTime.UtcNow.ToString("o")
                    ' Saving the page is heavy, so it runs off the UI thread.
                    Dim stats As Integer() = Await Task.Run(Function()
                                                                Using pageStore = AumetCatalogStore.OpenShared(databasePath, 60)
                                                                    Dim compareStats = pageStore.SaveComparedPage(32, response, True)
                                                                    Dim publicPrices = pageStore.SavePublicPrices(32, response)
                                                                    Return New Integer() {compareStats(0), compareStats(1), publicPrices}
                                                                End Using
                                                            End Function)
                    repriced += stats(2)
                    newProducts += stats(0)
                    changed += stats(1)
                    downloadedTotal += data.Count
                    Dim additional = TryCast(response("additional"), Newtonsoft.Json.Linq.JObject)
                    Dim parsedPages As Integer
                    ' A positive numPages from the server replaces the estimate. Without it,
                    ' reaching the estimated last page pushes the maximum one further: an estimate
                    ' of 14 at page 14 becomes 15, so the bar never shows complete early.
                    If additional IsNot Nothing AndAlso Integer.TryParse(Convert.ToString(additional("numPages")), parsedPages) AndAlso parsedPages > 0 Then
                        totalPages = parsedPages
                        progress.Maximum = totalPages
                    ElseIf page >= progress.Maximum Then
                        progress.Maximum = page + 1
                    End If
                    ' Setting Value above Maximum throws, so the value is clamped.
                    progress.Value = Math.Min(page, progress.Maximum)
                    If totalPages > 0 AndAlso page >= totalPages Then Exit While
                    page += 1
                    ' The pause between pages is cancellable. Cancelling it throws an
                    ' OperationCanceledException, which the handler below catches.
                    Await Task.Delay(1500, token)
                End While
            End Using
            progress.Value = progress.Maximum

            ' Prepare the price history for the downloaded prices.
            lblProgress.Text = "جاري تجهيز سجل الأسعار…"
            ' The price history is prepared only after the page loop finishes normally. A
            ' cancelled or failed download skips this step.
            Await Task.Run(Sub()
                               Using store = AumetCatalogStore.OpenShared(databasePath, 60)
                                   store.PreparePriceHistory(32)
                               End Using
                           End Sub)

            lblProgress.Text = String.Format("خلص تحميل الكتالوج: {0:N0} صنف · جديد {1:N0} · اتغير {2:N0} · سعر اتغير {3:N0}. دوس ""ربط تلقائي"" عشان يربط الجديد.",
                downloadedTotal, newProducts, changed, repriced)
            DropIndex()   ' new products / prices — rebuild the matching index
        Catch ex As OperationCanceledException
            lblProgress.Text = String.Format("اتوقف التحميل. اللي اتحمّل ({0:N0} صنف) اتحفظ.", downloadedTotal)
            DropIndex()
        Catch ex As Exception
            lblProgress.Text = "تعذر تحميل الكتالوج: " & ex.Message
            ' Pages saved before the error are kept, so the index is rebuilt for them as well.
            DropIndex()
        Finally
            ' The busy flag is released on every outcome, and ShowCatalogInfo refreshes the
            ' catalog label with the new count and date.
            cts.Dispose() : cts = Nothing
            progress.Style = ProgressBarStyle.Continuous
            progress.Value = 0
            btnCatalog.Enabled = True
            btnRun.Enabled = True
            btnStop.Enabled = False
            ShowCatalogInfo()
        End Try
    End Sub

    ''' <summary>
    ''' The next EnsureIndexAsync rebuilds from disk. Other panels keep their own index field until
    ''' they clear it themselves.
    ''' </summary>
    Private Sub DropIndex()
        index = Nothing
        sharedIndex = Nothing
    End Sub

    ''' <summary>
    ''' Refills only if rows are already loaded. Otherwise the FillGrid in LoadRowsAsync picks up
    ''' the index when the rows arrive.
    ''' </summary>
    Private Async Sub LoadIndexInBackground()
        Dim ok = Await EnsureIndexAsync()
        If ok AndAlso rows.Count > 0 Then FillGrid()
    End Sub

    ' ===================== Link file export / import =====================

    ''' <summary>
    ''' Exports just the barcode-to-Aumet-product links (no prices, no stock balances,
    ''' no item names from the user's data) to a small shareable file.
    ''' </summary>
    Private Async Sub ExportLinksAsync()
        ' The suggested file name carries today's date in invariant yyyyMMdd form.
        Dim dlg As New SaveFileDialog() With {.Filter = "ربط أصناف أوميت (*.aumetlinks)|*.aumetlinks",
            .FileName = "aumet-links-" & DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & ".aumetlinks"}
        Using dlg
            If dlg.ShowDialog(Me.FindForm()) <> DialogResult.OK Then Return
            lblProgress.Text = "جاري حفظ الربط في ملف…"
            Try
                Dim fileName = dlg.FileName
                ' ExportLinks returns the number of links written, which the message reports as
                ' barcodes.
                Dim count As Integer = Await Task.Run(Function() AumetProductLinking.ExportLinks(fileName))
                lblProgress.Text = String.Format("اتحفظ ربط {0:N0} باركود في الملف (من غير أسعار ولا أرصدة ولا أسماء أصنافك): {1}", count, fileName)
            Catch ex As Exception
                lblProgress.Text = "تعذر حفظ الربط: " & ex.Message
            End Try
        End Using
    End Sub

    Private Async Sub ImportLinksAsync()
        ' Blocked while a job runs, because the import changes links the running job may also be
        ' writing.
        If cts IsNot Nothing Then Return
        Dim dlg As New OpenFileDialog() With {.Filter = "ربط أصناف أوميت (*.aumetlinks)|*.aumetlinks"}
        Using dlg
            If dlg.ShowDialog(Me.FindForm()) <> DialogResult.OK Then Return
            If Not Await EnsureIndexAsync() Then Return
            lblProgress.Text = "جاري ربط الأصناف من الملف بالباركود…"
            Try
                Dim fileName = dlg.FileName
                ' A local copy of the index is handed to the worker, so a concurrent DropIndex
                ' does not affect the import.
                Dim catalogIndex = index
                Dim result As Integer() = Await Task.Run(Function() AumetProductLinking.ImportLinks(fileName, catalogIndex))
                ' Reloads the rows so the newly imported links show in the grid. result(0) is the
                ' number of rows linked and result(1) the number of barcodes in the file.
                LoadRowsAsync() ' refresh the grid
                lblProgress.Text = String.Format("اتربط {0:N0} صنف بالباركود من الملف (الملف فيه {1:N0} باركود). الأصناف المربوطة قبل كده ما اتغيرتش. باقي الأصناف دوس لها ""ربط تلقائي"".", result(0), result(1))
            Catch ex As Exception
                lblProgress.Text = "تعذر استيراد الربط: " & ex.Message
            End Try
        End Using
    End Sub

    ' ===================== Catalog export / import =====================

    Private Async Sub ExportCatalogAsync()
        ' Returns with a message before showing the dialog when there is no local catalog to
        ' export.
        Dim dbPath = Await Task.Run(Function() AumetCatalogStore.DefaultDatabasePath())
        If Not File.Exists(dbPath) Then
            MessageBox.Show("مفيش كتالوج على الجهاز ده.", "كتالوج أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim dlg As New SaveFileDialog() With {.Filter = "كتالوج أوميت (*.aumetcat)|*.aumetcat",
            .FileName = "aumet-catalog-" & DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & ".aumetcat"}
        Using dlg
            If dlg.ShowDialog(Me.FindForm()) <> DialogResult.OK Then Return
            lblProgress.Text = "جاري حفظ الكتالوج في ملف…"
            Try
                Dim packageFilePath = dlg.FileName
                Dim count As Integer = Await Task.Run(Function()
                                                          Using s = AumetCatalogStore.OpenShared(dbPath, 60)
                                                              Return s.ExportPackage(32, packageFilePath)
                                                          End Using
                                                      End Function)
                ' Reports the package size in megabytes: 5,242,880 bytes shows as "5.0".
                Dim mb As Double = New FileInfo(packageFilePath).Length / 1024 / 1024
                lblProgress.Text = String.Format("اتحفظ {0:N0} صنف في الملف ({1:0.0} ميجا): {2}", count, mb, packageFilePath)
            Catch ex As Exception
                lblProgress.Text = "تعذر حفظ الكتالوج: " & ex.Message
            End Try
        End Using
    End Sub

    Private Async Sub ImportCatalogAsync()
        ' Blocked while a download or auto-link run is in progress.
        If cts IsNot Nothing Then Return
        Dim dlg As New OpenFileDialog() With {.Filter = "كتالوج أوميت (*.aumetcat)|*.aumetcat"}
        Using dlg
            If dlg.ShowDialog(Me.FindForm()) <> DialogResult.OK Then Return
            lblProgress.Text = "جاري تحميل الكتالوج من الملف…"
            Try
                Dim packageFile = dlg.FileName
                Dim databasePath = Await Task.Run(Function() AumetCatalogStore.DefaultDatabasePath())
                Dim count As Integer = Await Task.Run(Function()
                                                          Using s = AumetCatalogStore.OpenShared(databasePath, 60)
                                                              Return s.ImportPackage(32, packageFile)
                                                          End Using
                                                      End Function)
                ' The imported products invalidate the index, and the catalog label is recounted.
                ' Existing row links are left as they are until auto-link runs again.
                DropIndex()
                ShowCatalogInfo()
                lblProgress.Text = String.Format("اتحمّل {0:N0} صنف من الملف. دوس ""ربط تلقائي"".", count)
            Catch ex As Exception
                lblProgress.Text = "تعذر تحميل الملف: " & ex.Message
            End Try
        End Using
    End Sub

    Private Async Sub ShowCoverageAsync()
        Dim dbPath = Await Task.Run(Function() AumetCatalogStore.DefaultDatabasePath())
        ' Does nothing when there is no local catalog.
        If Not File.Exists(dbPath) Then Return
        lblProgress.Text = "جاري عد البيانات في الكتالوج…"
        Try
            Dim stats = Await Task.Run(Function()
                                           Using store = AumetCatalogStore.OpenShared(dbPath, 60)
                                               Return store.FieldCoverage(32)
                                           End Using
                                       End Function)
            ' The first entry is the total product count, and each later entry is a field name
            ' with the number of products that have it. Clamping the total to at least 1 avoids
            ' dividing by zero on an empty catalog. For example, 800 of 2000 shows as 40%.
            Dim total As Integer = Math.Max(1, stats(0).Value)
            Dim report As New System.Text.StringBuilder()
            report.AppendLine(String.Format("أصناف الكتالوج: {0:N0}", stats(0).Value))
            report.AppendLine()
            For Each kv In stats.Skip(1)
                report.AppendLine(String.Format("{0}: {1:N0} صنف ({2:0}%)", kv.Key, kv.Value, kv.Value * 100.0 / total))
            Next
            report.AppendLine()
            report.AppendLine("دواعي الاستعمال والوصف مش موجودين في بيانات أوميت.")
            lblProgress.Text = ""
            MessageBox.Show(report.ToString(), "البيانات المتاحة في كتالوج أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            lblProgress.Text = "تعذر العد: " & ex.Message
        End Try
    End Sub

    ' ===================== Auto-link run =====================

    Private Async Sub RunAutoLinkAsync(includeReview As Boolean)
        ' The toolbar button passes False, so from there rows under review are not re-matched.
        If cts IsNot Nothing Then Return
        If rows.Count = 0 Then
            lblProgress.Text = "دوس ""تحميل"" الأول."
            Return
        End If
        If Not Await EnsureIndexAsync() Then Return
        ' Checked again after the Await, because another job may have taken cts while the index
        ' was loading.
        If cts IsNot Nothing Then Return
        Dim targets As List(Of AumetLinkRow) = rows.Where(
            Function(r) r.State = "" OrElse r.State = "none" OrElse (includeReview AndAlso r.State = "review")).ToList()
        If targets.Count = 0 Then
            lblProgress.Text = "كل الأصناف متربطة أو متراجعة."
            Return
        End If

        Dim online As Boolean = chkOnline.Checked
        ' Returns without a message when there is no local catalog and online search is off. The
        ' empty-catalog text set by EnsureIndexAsync stays on screen.
        If index.Products.Count = 0 AndAlso Not online Then Return

        cts = New CancellationTokenSource()
        Dim token = cts.Token
        btnRun.Enabled = False
        btnStop.Enabled = True
        progress.Maximum = targets.Count
        progress.Value = 0

        Dim linked As Integer = 0, toReview As Integer = 0, notFound As Integer = 0
        Dim client As AumetNativeClient = Nothing
        Dim started = DateTime.Now
        ' A local copy keeps the background work on this index even if DropIndex runs meanwhile.
        Dim catalogIndex = index
        Try
            For i As Integer = 0 To targets.Count - 1
                token.ThrowIfCancellationRequested()
                Dim row = targets(i)
                ' Matching and saving run off the UI thread.
                Dim res As AumetMatchResult =
                    Await Task.Run(Function() AumetProductLinking.MatchLocal(catalogIndex, row, AumetProductLinking.LargeUnitPrice(row)))
                ' Online search runs only for rows the local match found nothing for. The client
                ' connects on first need, is reused for later rows, and is disposed in Finally.
                If res.State = "none" AndAlso online Then
                    If client Is Nothing Then client = Await AumetNativeClient.ConnectAsync(token)
                    res = Await AumetNativeRunner.MatchOnlineAsync(client,
                        If(row.Name <> "", row.Name, row.NameAr), row.NameAr, row.Barcode,
                        AumetProductLinking.LargeUnitPrice(row), token)
                End If
                ' Each result is applied as soon as it is found, so a cancelled or failed run
                ' keeps every row processed before it.
                Await Task.Run(Sub() AumetProductLinking.Apply(row, res, catalogIndex))
                Select Case res.State
                    Case "auto" : linked += 1
                    Case "review" : toReview += 1
                    Case Else : notFound += 1
                End Select
                progress.Value = i + 1
                ' The label and grid row are refreshed only on every 10th row and the last row, to
                ' keep UI work down. Other rows appear through the FillGrid in Finally.
                If (i + 1) Mod 10 = 0 OrElse i = targets.Count - 1 Then
                    ' The remaining time is the average seconds per row multiplied by the rows
                    ' left. For example, 50 rows in 100 s with 150 left gives 2 × 150 = 300 s.
                    Dim remaining As Integer = CInt((DateTime.Now - started).TotalSeconds / (i + 1) * (targets.Count - i - 1))
                    lblProgress.Text = String.Format("{0:N0}/{1:N0} · اتربط {2} · مراجعة {3} · مش لاقيه {4} · متبقي ~{5} ث",
                        i + 1, targets.Count, linked, toReview, notFound, remaining)
                    RefreshRow(row)
                End If
            Next
            lblProgress.Text = String.Format("خلص: اتربط {0} · محتاج مراجعة {1} · مش لاقيه {2}. راجع الصفراء بدبل كليك.",
                linked, toReview, notFound)
        Catch ex As OperationCanceledException
            lblProgress.Text = String.Format("اتوقف. اتربط {0} · مراجعة {1} · مش لاقيه {2}. اللي اتحفظ محفوظ.", linked, toReview, notFound)
        Catch ex As Exception
            lblProgress.Text = "حصل خطأ: " & ex.Message
        Finally
            If client IsNot Nothing Then client.Dispose()
            cts.Dispose() : cts = Nothing
            btnRun.Enabled = True
            btnStop.Enabled = False
            ' Rebuilds the grid on every outcome so all applied results are shown.
            FillGrid()
        End Try
    End Sub

End Class
