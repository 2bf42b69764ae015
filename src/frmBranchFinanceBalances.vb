' Shows each branch's finance account balances in a grid, grouped by branch, with a bold subtotal
' row after each branch and a grand total at the end. A load runs when the form is shown, when
' refresh is clicked and when the inactive checkbox is toggled. Each load fetches rows on a
' background thread and fills the grid back on the UI thread. A shared version counter lets only
' the newest load touch the grid, status label and button. The bold font for total rows is created
' once on demand and disposed with the form.
Partial Public Class frmBranchFinanceBalances
    ''' <summary>
    ''' Each load increments this and keeps its own copy; a mismatch after the await means a newer
    ''' load has started, so the older one leaves the UI alone.
    ''' </summary>
    Private loadVersion As Integer
    Private totalRowFont As Font

    Sub New()
        Me.Text = "أرصدة خزن الفروع"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New System.Drawing.Font("Tahoma", 10)
        Me.ClientSize = New System.Drawing.Size(820, 520)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent

        Dim top As New FlowLayoutPanel With {
            .Dock = DockStyle.Top, .Height = 42, .Padding = New Padding(6), .WrapContents = False
        }
        top.Controls.Add(btnRefresh)
        top.Controls.Add(chkInactive)

        grid.Columns.Add("colBranch", "الفرع")
        grid.Columns.Add("colType", "النوع")
        grid.Columns.Add("colName", "الحساب")
        grid.Columns.Add("colBalance", "الرصيد")
        grid.Columns.Add("colUpdated", "آخر تحديث من الفرع")
        grid.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font("Tahoma", 10, System.Drawing.FontStyle.Bold)
        grid.Columns("colBalance").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        Me.Controls.Add(grid)
        Me.Controls.Add(lblStatus)
        Me.Controls.Add(top)
        grid.BringToFront()

        ' These handlers return at their first await, so loads can overlap; loadVersion decides
        ' which one wins.
        AddHandler btnRefresh.Click, Async Sub() Await LoadAsync()
        AddHandler chkInactive.CheckedChanged, Async Sub() Await LoadAsync()
        AddHandler Me.Shown, Async Sub() Await LoadAsync()
        AddHandler Me.Disposed, Sub() If totalRowFont IsNot Nothing Then totalRowFont.Dispose()
    End Sub

    Public Sub Reset()
    End Sub

    ''' <summary>
    ''' The caption goes in the branch column, and the total is formatted with two decimals in the
    ''' current culture, e.g. 1234.5 becomes "1,234.50" under en-US.
    ''' </summary>
    Private Sub AddTotalRow(caption As String, total As Decimal)
        Dim i = grid.Rows.Add(caption, "", "", total.ToString("N2"), "")
        If totalRowFont Is Nothing Then totalRowFont = New Font(grid.Font, FontStyle.Bold)
        grid.Rows(i).DefaultCellStyle.Font = totalRowFont
        grid.Rows(i).DefaultCellStyle.BackColor = Color.WhiteSmoke
    End Sub

    ''' <summary>
    ''' Maps the stored numeric type to its label; any code not listed gets the generic label.
    ''' </summary>
    Private Shared Function TypeName(accountType As Integer) As String
        Select Case accountType
            Case CInt(FinanceAccountType.Safe) : Return "خزنة"
            Case CInt(FinanceAccountType.PosPoint) : Return "نقطة بيع"
            Case CInt(FinanceAccountType.Bank) : Return "بنك"
            Case CInt(FinanceAccountType.EWallet) : Return "محفظة"
            Case Else : Return "حساب"
        End Select
    End Function

    Private Async Function LoadAsync() As Task
        ' The connection string is read on the UI thread, before the work moves to the thread
        ' pool.
        Dim connStr = ModCS.cs
        loadVersion += 1
        Dim myVersion = loadVersion
        btnRefresh.Enabled = False
        lblStatus.Text = "جاري التحميل..."
        Try
            Dim rows = Await Task.Run(Function() BranchFinanceSyncHelper.GetBranchFinanceBalances(connStr))
            ' A superseded load stops here, so the newer load's rows are not cleared or
            ' duplicated.
            If myVersion <> loadVersion Then Return

            ' The checkbox is read after the fetch, so the filter uses its state at the time the
            ' results arrive.
            Dim showInactive = chkInactive.Checked
            grid.Rows.Clear()

            Dim currentBranch As String = Nothing
            Dim branchTotal As Decimal = 0
            Dim grandTotal As Decimal = 0
            Dim lastUpdate As DateTime? = Nothing

            ' A subtotal is emitted each time BranchName differs from the last kept row, so each
            ' branch's rows must arrive together; rows A 100, A -20, B 50 give subtotals of 80 and
            ' 50 and a grand total of 130.
            For Each r In rows
                ' Skipped inactive rows add nothing to any total.
                If Not r.IsActive AndAlso Not showInactive Then Continue For

                If currentBranch IsNot Nothing AndAlso r.BranchName <> currentBranch Then
                    AddTotalRow("إجمالي " & currentBranch, branchTotal)
                    branchTotal = 0
                End If
                currentBranch = r.BranchName

                Dim i = grid.Rows.Add(r.BranchName,
                                      TypeName(r.AccountType),
                                      r.AccountName & If(r.IsActive, "", " (موقوف)"),
                                      r.Balance.ToString("N2"),
                                      If(r.UpdatedAt.HasValue, r.UpdatedAt.Value.ToString("yyyy/MM/dd hh:mm tt"), ""))
                If r.Balance < 0 Then grid.Rows(i).Cells("colBalance").Style.ForeColor = Color.DarkRed
                branchTotal += r.Balance
                grandTotal += r.Balance
                If r.UpdatedAt.HasValue AndAlso (Not lastUpdate.HasValue OrElse r.UpdatedAt.Value < lastUpdate.Value) Then lastUpdate = r.UpdatedAt
            Next

            ' If no row was kept, neither a subtotal nor a grand total is added.
            If currentBranch IsNot Nothing Then
                AddTotalRow("إجمالي " & currentBranch, branchTotal)
                AddTotalRow("الإجمالي لكل الفروع", grandTotal)
            End If

            lblStatus.Text = If(rows.Count = 0,
                                "لسه مفيش أرصدة وصلت من الفروع.",
                               "الأرصدة زي ما الفروع بعتتها. الرصيد بيتبعت لما يتغير، فوقت آخر تحديث هو آخر حركة على الخزنة.")
        Catch ex As Exception
            ' Only the current load reports its error, so a stale failure cannot overwrite a newer
            ' status.
            If myVersion = loadVersion Then lblStatus.Text = "تعذر التحميل: " & ex.Message
        Finally
            ' Older loads leave the button disabled, and the newest load re-enables it.
            If myVersion = loadVersion Then btnRefresh.Enabled = True
        End Try
    End Function
End Class
