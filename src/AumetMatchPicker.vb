' Shows a modal picker that links one local item to a scored platform candidate, or marks the item
' as absent from the platform. The constructor builds the layout, fills the grid through
' ShowCandidates and wires the handlers. Each grid row carries its candidate object in Tag, and
' Accept reads it back from there. Both the accept path and the exclude path close the dialog with
' OK, so after OK a caller has to check MarkExcluded as well as Choice.
Imports System.Globalization

''' <summary>
''' نافذة اختيار صنف أوميت لصنف معين. بتعرض أفضل تطابق مقترَح (بالتشابه) مع إمكانية
''' اختيار ترشيح تاني أو بحث بكلمة مختلفة، أو تعليم الصنف إنه مش موجود على أوميت.
''' </summary>
Public Class AumetMatchPicker

    ''' <summary>
    ''' The item code is kept so that later searches can pass it to SearchCandidatesAsync together
    ''' with the typed term.
    ''' </summary>
    Private ReadOnly code As String

    ''' <summary>
    ''' Stays Nothing when the dialog closes through the exclude button or Cancel.
    ''' </summary>
    Public Property Choice As AumetScoredCandidate
    Public Property MarkExcluded As Boolean

    Public Sub New(code As String, itemName As String, sellingPrice As Decimal)
        ' Loads the stored candidates for the code and passes them to the full constructor.
        Me.New(code, itemName, sellingPrice, AumetNativeRunner.CandidatesFor(code))
    End Sub

    Private Sub ShowCandidates(list As List(Of AumetScoredCandidate))
        ' Clearing first means each call, including after a search, replaces the rows rather than
        ' appending to them.
        grid.Rows.Clear()
        For Each g In list
            ' The score is shown as a whole percent, so 0.873 becomes "87%". A missing price gives
            ' an empty cell. Invariant culture keeps '.' as the decimal point in the right-to-left
            ' UI.
            Dim i = grid.Rows.Add(g.Name, If(g.Price.HasValue, g.Price.Value.ToString("0.00", CultureInfo.InvariantCulture), ""), (g.Score * 100).ToString("0", CultureInfo.InvariantCulture) & "%", g.ProductId)
            ' Accept reads the candidate from Tag, so it does not depend on the cell text or the
            ' column order.
            grid.Rows(i).Tag = g
        Next
        info.Text = If(list.Count = 0, "مفيش ترشيحات. ابحث باسم تاني أو بالباركود.", list.Count.ToString(CultureInfo.InvariantCulture) & " ترشيح")
    End Sub

    Private Sub Accept()
        ' With no current row, or with a Tag that is not a candidate, the dialog stays open.
        If grid.CurrentRow Is Nothing Then Return
        Choice = TryCast(grid.CurrentRow.Tag, AumetScoredCandidate)
        If Choice IsNot Nothing Then DialogResult = DialogResult.OK
    End Sub

    Private Async Function SearchAsync() As Task
        Dim term = searchBox.Text.Trim()
        ' A term shorter than two characters is ignored without a message, and the current rows
        ' stay.
        If term.Length < 2 Then Return
        info.Text = "جاري البحث…"
        Try
            Dim list = Await AumetNativeRunner.SearchCandidatesAsync(code, term)
            ShowCandidates(list)
        Catch ex As Exception
            ' On failure the earlier rows are left in the grid and only the message is shown.
            info.Text = ex.Message
        End Try
    End Function

    Public Sub New(code As String, itemName As String, sellingPrice As Decimal, candidates As List(Of AumetScoredCandidate))
        Me.code = code
        Text = "اختيار الصنف على أوميت · " & itemName
        Font = New Font("Tahoma", 9)
        RightToLeft = RightToLeft.Yes : RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent : Size = New Size(820, 460) : MinimumSize = New Size(640, 360)

        ' شريط علوي: الصنف الحالي + بحث
        Dim top As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 40, .Padding = New Padding(6, 6, 6, 0)}
        top.Controls.Add(New Label With {.Text = "صنفك: " & itemName & If(sellingPrice > 0D, " · سعر البيع " & sellingPrice.ToString("0.00", CultureInfo.InvariantCulture), ""),
                                         .AutoSize = True, .Font = New Font("Tahoma", 9, FontStyle.Bold), .Margin = New Padding(4, 8, 12, 0)})
        top.Controls.Add(New Label With {.Text = "بحث في أوميت:", .AutoSize = True, .Margin = New Padding(4, 8, 2, 0)})
        top.Controls.Add(searchBox)
        Dim btnSearch As New Button With {.Text = "بحث", .Width = 70, .Height = 26}
        top.Controls.Add(btnSearch)
        top.Controls.Add(info)

        ' الجدول
        grid.Dock = DockStyle.Fill : grid.ReadOnly = True : grid.AllowUserToAddRows = False
        grid.RowHeadersVisible = False : grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.MultiSelect = False : grid.BackgroundColor = Color.White
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colName", .HeaderText = "الصنف على أوميت", .FillWeight = 320})
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colPrice", .HeaderText = "سعر الجمهور", .FillWeight = 80})
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colScore", .HeaderText = "التشابه", .FillWeight = 60})
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colId", .HeaderText = "رقم أوميت", .FillWeight = 70})

        ' أزرار سفلية
        Dim bottom As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 44, .Padding = New Padding(6)}
        Dim btnPick As New Button With {.Text = "اعتمد المحدد", .Width = 120, .Height = 30, .BackColor = Color.SeaGreen, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat}
        Dim btnNone As New Button With {.Text = "الصنف مش موجود على أوميت", .Width = 190, .Height = 30, .BackColor = Color.Firebrick, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat}
        Dim btnCancel As New Button With {.Text = "إلغاء", .Width = 80, .Height = 30, .DialogResult = DialogResult.Cancel}
        bottom.Controls.AddRange({btnPick, btnNone, btnCancel})

        ' Adding the Fill grid first puts it at the front of the z-order, so the top and bottom
        ' panels dock first and the grid takes the space left over.
        Controls.Add(grid) : Controls.Add(top) : Controls.Add(bottom)
        ' Pressing Escape clicks this button, which closes the dialog with Cancel.
        CancelButton = btnCancel

        ' A Nothing list becomes an empty one, so the "no candidates" hint is shown instead of an
        ' error.
        ShowCandidates(If(candidates, New List(Of AumetScoredCandidate)))
        ' Prefilling the box with the item name lets Enter or Search run right away.
        searchBox.Text = itemName

        AddHandler btnPick.Click, Sub() Accept()
        ' A RowIndex of -1 is a header double-click, which is ignored.
        AddHandler grid.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then Accept()
        AddHandler btnNone.Click, Sub()
                                      MarkExcluded = True
                                      DialogResult = DialogResult.OK
                                  End Sub
        AddHandler btnSearch.Click, Async Sub() Await SearchAsync()
        AddHandler searchBox.KeyDown, Async Sub(s, e)
                                          If e.KeyCode = Keys.Enter Then
                                              ' Marks the Enter key as handled, so it goes no
                                              ' further than this search.
                                              e.SuppressKeyPress = True
                                              Await SearchAsync()
                                          End If
                                      End Sub
    End Sub

End Class
