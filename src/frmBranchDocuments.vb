' A window that lists branch documents filtered by branch, document kind and date range, with the
' selected document's lines in a lower grid and per-kind counts and totals in a label. When the
' form is shown it sizes the splitter, loads the branch list and then the documents. The Show
' button reloads the documents, and a change of selection in the document grid loads that
' document's lines. Queries run on the thread pool, while the grids are filled on the UI thread.
' The two fields keep a document reload and its line loads from overlapping, and keep an older
' line result from overwriting a newer one.
Partial Public Class frmBranchDocuments
    Inherits Form

    ''' <summary>
    ''' Set while documents load, so LoadLinesAsync returns early for the SelectionChanged events
    ''' that clearing and refilling gridDocs raises.
    ''' </summary>
    Private _loading As Boolean
    ''' <summary>
    ''' Bumped by every line request and every document reload; a line load applies its result only
    ''' if the counter still equals the value it captured.
    ''' </summary>
    Private _linesVersion As Integer

    Public Sub New()
        Text = "حركة الفروع"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10.0F)
        ClientSize = New Size(1100, 640)
        StartPosition = FormStartPosition.CenterParent

        Dim bar As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 42, .Padding = New Padding(6), .WrapContents = False}
        bar.Controls.Add(New Label() With {.Text = "الفرع:", .AutoSize = True, .Margin = New Padding(4, 8, 2, 0)})
        bar.Controls.Add(cmbBranch)
        bar.Controls.Add(New Label() With {.Text = "النوع:", .AutoSize = True, .Margin = New Padding(10, 8, 2, 0)})
        bar.Controls.Add(cmbKind)
        bar.Controls.Add(New Label() With {.Text = "من:", .AutoSize = True, .Margin = New Padding(10, 8, 2, 0)})
        bar.Controls.Add(dtFrom)
        bar.Controls.Add(New Label() With {.Text = "إلى:", .AutoSize = True, .Margin = New Padding(10, 8, 2, 0)})
        bar.Controls.Add(dtTo)
        bar.Controls.Add(btnShow)

        ' The two hidden columns hold the kind key and RepID that LoadLinesAsync reads back from
        ' the selected row.
        gridDocs.Columns.Add("colKindKey", "")
        gridDocs.Columns.Add("colRepId", "")
        gridDocs.Columns.Add("colBranch", "الفرع")
        gridDocs.Columns.Add("colKind", "النوع")
        gridDocs.Columns.Add("colNo", "الرقم")
        gridDocs.Columns.Add("colDate", "التاريخ")
        gridDocs.Columns.Add("colParty", "العميل / المورد / البيان")
        gridDocs.Columns.Add("colAmount", "الإجمالي")
        gridDocs.Columns.Add("colPaid", "المدفوع")
        gridDocs.Columns.Add("colRemaining", "الباقي")
        gridDocs.Columns.Add("colNotes", "ملاحظات")
        gridDocs.Columns("colKindKey").Visible = False
        gridDocs.Columns("colRepId").Visible = False
        gridDocs.Columns("colParty").FillWeight = 160.0F
        gridDocs.Columns("colNotes").FillWeight = 130.0F
        gridDocs.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10.0F, FontStyle.Bold)

        gridLines.Columns.Add("colCode", "الكود")
        gridLines.Columns.Add("colName", "الصنف / البيان")
        gridLines.Columns.Add("colQty", "الكمية")
        gridLines.Columns.Add("colReturned", "مرتجع")
        gridLines.Columns.Add("colPrice", "السعر")
        gridLines.Columns.Add("colDiscount", "الخصم")
        gridLines.Columns.Add("colTotal", "الإجمالي")
        gridLines.Columns("colName").FillWeight = 220.0F

        split.Panel1.Controls.Add(gridDocs)
        split.Panel2.Controls.Add(gridLines)

        Controls.Add(split)
        Controls.Add(lblTotals)
        Controls.Add(bar)

        split.BringToFront()

        For Each kind In BranchViewsHelper.GetBranchDocumentKinds()
            cmbKind.Items.Add(New KindItem() With {.Key = kind.Key, .Name = kind.Value})
        Next
        ' LoadDocumentsAsync casts cmbKind.SelectedItem with no null check, so this sets a default
        ' kind before any load.
        cmbKind.SelectedIndex = 0

        ' Only the date part of each picker is read later, so the first load covers today only.
        dtFrom.Value = Date.Today
        dtTo.Value = Date.Today

        AddHandler btnShow.Click, Async Sub() Await LoadDocumentsAsync()
        AddHandler gridDocs.SelectionChanged, Async Sub() Await LoadLinesAsync()
        ' Branches load before documents so that the all-branches entry is selected when the
        ' filter is read. The splitter gets 62% of the height with a floor of 150, e.g. 600 gives
        ' 372, and any exception from setting it is ignored so loading still runs.
        AddHandler Shown, Async Sub()
                              Try
                                  split.SplitterDistance = Math.Max(150, CInt(split.Height * 0.62))
                              Catch
                              End Try
                              Await LoadBranchesAsync()
                              Await LoadDocumentsAsync()
                          End Sub
    End Sub

    Public Sub Reset()
    End Sub

    ''' <summary>
    ''' Serves both combos: kind entries use Key and branch entries use WarehouseID, while ToString
    ''' supplies the displayed Name.
    ''' </summary>
    Private Class KindItem
        Public Property Key As String = ""
        Public Property Name As String = ""
        Public Property WarehouseID As Integer

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' On failure the combo keeps its previous items and the message goes to lblTotals;
    ''' LoadDocumentsAsync then uses 0 when nothing is selected.
    ''' </summary>
    Private Async Function LoadBranchesAsync() As Task
        Dim cs As String = ModCS.cs
        Dim branches As List(Of BranchViewsHelper.PlaceInfo)

        Try
            branches = Await Task.Run(Function() BranchViewsHelper.GetBranchPlaces(cs))

            cmbBranch.Items.Clear()
            ' Carries WarehouseID 0, the same value LoadDocumentsAsync passes when no branch is
            ' selected.
            cmbBranch.Items.Add(New KindItem() With {.Name = "كل الفروع", .WarehouseID = 0})
            For Each branch In branches
                cmbBranch.Items.Add(New KindItem() With {.Name = branch.Name, .WarehouseID = branch.WarehouseID})
            Next
            cmbBranch.SelectedIndex = 0
        Catch ex As Exception
            lblTotals.Text = "تعذر تحميل الفروع: " & ex.Message
        End Try
    End Function

    Private Async Function LoadDocumentsAsync() As Task
        ' Drops a click or call that arrives while a load is already running.
        If _loading Then Return
        _loading = True
        btnShow.Enabled = False

        Dim cs As String = ModCS.cs
        ' Filter values and the connection string are read here on the UI thread, because WinForms
        ' controls must not be touched inside Task.Run.
        Dim warehouseId As Integer = If(cmbBranch.SelectedItem Is Nothing, 0, DirectCast(cmbBranch.SelectedItem, KindItem).WarehouseID)
        Dim kind As String = DirectCast(cmbKind.SelectedItem, KindItem).Key
        Dim fromDate As Date = dtFrom.Value.Date
        Dim toDate As Date = dtTo.Value.Date

        lblTotals.Text = "جاري التحميل..."

        Try
            Dim table As Data.DataTable
            Try
                table = Await Task.Run(Function() BranchViewsHelper.GetBranchDocuments(cs, warehouseId, kind, fromDate, toDate))

                gridDocs.Rows.Clear()
                gridLines.Rows.Clear()
                ' Invalidates any line load still running for a row of the old list.
                _linesVersion += 1

                Dim totalsByKind As New Dictionary(Of String, Decimal)
                Dim countByKind As New Dictionary(Of String, Integer)

                For Each row As Data.DataRow In table.Rows
                    Dim rowKind As String = Convert.ToString(row("Kind"))
                    Dim amount As Decimal = Convert.ToDecimal(row("Amount"))
                    ' Kinds other than Sale and Purchase show blank Paid and Remaining cells, but
                    ' their Amount still counts toward the totals.
                    Dim preReceived As Boolean = (rowKind <> "Sale" AndAlso rowKind <> "Purchase")
                    gridDocs.Rows.Add(rowKind, row("RepID"), row("Branch"), BranchViewsHelper.GetBranchDocumentKindName(rowKind), row("DocNo"),
                        If(row("DocDate") Is DBNull.Value, "", Convert.ToDateTime(row("DocDate")).ToString("yyyy/MM/dd hh:mm tt")),
                        row("Party"),
                        amount.ToString("N2"),
                        If(preReceived, "", Convert.ToDecimal(row("Paid")).ToString("N2")),
                        If(preReceived, "", Convert.ToDecimal(row("Remaining")).ToString("N2")),
                        row("Notes"))
                    ' Accumulates per kind, e.g. Sale rows of 100 and 50 give a count of 2 and a
                    ' total of 150.00.
                    If Not totalsByKind.ContainsKey(rowKind) Then
                        totalsByKind(rowKind) = 0D
                        countByKind(rowKind) = 0
                    End If
                    totalsByKind(rowKind) += amount
                    countByKind(rowKind) += 1
                Next

                If table.Rows.Count = 0 Then
                    lblTotals.Text = "مفيش حركة من الفروع في الفترة دي."
                Else
                    ' Follows the order of GetBranchDocumentKinds and lists only kinds that occur,
                    ' each as "name: count — total".
                    lblTotals.Text = String.Join("   |   ", BranchViewsHelper.GetBranchDocumentKinds() _
                        .Where(Function(x) totalsByKind.ContainsKey(x.Key)) _
                        .Select(Function(x) x.Value & ": " & countByKind(x.Key).ToString() & " — " & totalsByKind(x.Key).ToString("N2")))
                End If
            Catch ex As Exception
                lblTotals.Text = "تعذر التحميل: " & ex.Message
            End Try
        Finally
            ' Runs even after an error, so the button and the guard are always restored.
            btnShow.Enabled = True
            _loading = False
        End Try
        ' Called once _loading is cleared, to load lines for the row selected after the refill,
        ' since selection events during the fill were ignored.
        Await LoadLinesAsync()
    End Function

    Private Async Function LoadLinesAsync() As Task
        If _loading Then Return
        If gridDocs.SelectedRows.Count = 0 Then Return

        Dim kind As String = Convert.ToString(gridDocs.SelectedRows(0).Cells("colKindKey").Value)
        Dim repID As Integer = Convert.ToInt32(gridDocs.SelectedRows(0).Cells("colRepId").Value)
        Dim cs As String = ModCS.cs
        ' Captures a version for this request; a newer selection or reload changes _linesVersion
        ' before this await finishes.
        _linesVersion += 1
        Dim version As Integer = _linesVersion

        Dim table As Data.DataTable
        Try
            table = Await Task.Run(Function() BranchViewsHelper.GetBranchDocumentLines(cs, kind, repID))
            ' A newer request has started, so this result is discarded rather than overwriting its
            ' grid.
            If version <> _linesVersion Then Return

            gridLines.Rows.Clear()
            For Each row As Data.DataRow In table.Rows
                ' Zero returned quantities and zero discounts show as blank cells, and quantities
                ' drop trailing zeros, e.g. 2.50 shows as "2.5".
                gridLines.Rows.Add(row("ProductCode"), row("ProductName"), Convert.ToDecimal(row("Qty")).ToString("0.##"),
                    If(Convert.ToDecimal(row("ReturnedQty")) = 0D, "", Convert.ToDecimal(row("ReturnedQty")).ToString("0.##")),
                    Convert.ToDecimal(row("Price")).ToString("N2"),
                    If(Convert.ToDecimal(row("DiscountAmount")) = 0D, "", Convert.ToDecimal(row("DiscountAmount")).ToString("N2")),
                    Convert.ToDecimal(row("LineTotal")).ToString("N2"))
            Next
        Catch ex As Exception
            ' Errors from a stale request are ignored as well; a current error clears the lines
            ' and replaces the totals text.
            If version <> _linesVersion Then Return
            gridLines.Rows.Clear()
            lblTotals.Text = "تعذر تحميل التفاصيل: " & ex.Message
        End Try
    End Function

End Class
