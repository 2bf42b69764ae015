Imports System.Data.SqlClient

''' <summary>
''' The customer's statement of account: the ledger rows of one customer in a period, with the
''' balance brought forward from before it (the opening balance included) and the running balance
''' (debit less credit). Double-clicking a row shows the movement's details.
''' </summary>
Public Class frmCustomerLedger
    Inherits Form

    Friend ReadOnly cmbCustomer As New ComboBox With {.Width = 260}
    Friend ReadOnly txtCode As New TextBox With {.Width = 90}
    ''' <summary>
    ''' The start date defaults to the first of January of the current year, so a new statement
    ''' opens on the year to date.
    ''' </summary>
    Friend ReadOnly dtpFrom As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 120, .Value = New Date(Today.Year, 1, 1)}
    Friend ReadOnly dtpTo As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 120}
    Friend ReadOnly btnShow As New Button With {.Text = "عرض", .Size = New Size(80, 28)}
    Friend ReadOnly btnExport As New Button With {.Text = "Excel", .Size = New Size(80, 28)}
    Friend ReadOnly dgw As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False, .MultiSelect = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White}
    Friend ReadOnly lblTotals As New Label With {.Dock = DockStyle.Bottom, .Height = 30, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 10, FontStyle.Bold)}
    ''' <summary>
    ''' LoadStatement reads only txtCode, so whatever code the lookup leaves in that box decides
    ''' which customer is loaded.
    ''' </summary>
    Private ReadOnly _lookup As LedgerPartyLookup
    ''' <summary>The statement shown; Nothing until one is loaded.</summary>
    Friend Statement As DataTable

    Public Sub New()
        Text = "كشف حساب العميل"
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(980, 560)
        Dim filters As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 40, .Padding = New Padding(4)}
        ' The array order is the order of the filter bar; because the form is right-to-left, the
        ' first label sits at the right edge.
        For Each part As Control In {New Label With {.Text = "العميل", .AutoSize = True}, txtCode, cmbCustomer, New Label With {.Text = "من", .AutoSize = True}, dtpFrom,
                                     New Label With {.Text = "إلى", .AutoSize = True}, dtpTo, btnShow, btnExport}
            filters.Controls.Add(part)
        Next
        ' The grid is added first so it is docked last, filling only the space left by the top
        ' filter bar and the bottom totals label.
        Controls.AddRange({dgw, lblTotals, filters})
        ' The customer list is read once, in the constructor. A customer added later does not
        ' appear until the form is built again, and a database failure here stops the form from
        ' being created.
        Dim parties As New DataTable()
        Using cn As New SqlConnection(cs)
            Using da As New SqlDataAdapter("SELECT RTRIM(CustomerID) AS CustomerID, RTRIM(ISNULL([Name],N'')) AS [Name] FROM dbo.Customer ORDER BY [Name]", cn)
                da.Fill(parties)
            End Using
        End Using
        _lookup = New LedgerPartyLookup(Me, cmbCustomer, txtCode, parties, "CustomerID", "Name")
        AddHandler btnShow.Click, Sub() LoadStatement()
        ' Export needs a loaded statement, because Statement stays Nothing until LoadStatement has
        ' run once.
        AddHandler btnExport.Click, Sub() If Statement IsNot Nothing Then ExportExcel(dgw)
        AddHandler dgw.CellDoubleClick, AddressOf ShowMovement
    End Sub

    ''' <summary>Opens the statement of the given customer.</summary>
    Public Sub PresetCustomer(customerCode As String)
        ' A Nothing code becomes an empty one, so LoadStatement shows its warning instead of
        ' failing.
        txtCode.Text = If(customerCode, "").Trim()
        LoadStatement()
    End Sub

    Friend Sub LoadStatement()
        Dim code As String = txtCode.Text.Trim()
        ' With no code, the warning is shown and the grid and totals keep the previous statement.
        If code = "" Then
            MessageBox.Show("اختار العميل.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim table As New DataTable()
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Only an upper date bound is set, so every row before the period is also read and
            ' PrepareStatementPeriod can fold it into the balance brought forward. For a To day D,
            ' the bound is midnight starting D+1, which keeps all of day D whatever the hour.
            ' Codes are trimmed on both sides so padded IDs still match. Ordering by date, then
            ' Id, gives a fixed row order for the running balance, which starts at zero in every
            ' row.
            Using da As New SqlDataAdapter("SELECT lb.[Date] AS MovementDateValue, LTRIM(RTRIM(lb.PartyID)) AS CustomerCode, LTRIM(RTRIM(c.[Name])) AS CustomerName, LTRIM(RTRIM(lb.Label)) AS MovementType, " &
                                           "LTRIM(RTRIM(lb.LedgerNo)) AS LedgerNo, LTRIM(RTRIM(ISNULL(lb.Manual_Inv,N''))) AS ManualReference, ISNULL(lb.Debit,0) AS Debit, ISNULL(lb.Credit,0) AS Credit, CAST(0 AS DECIMAL(18,2)) AS RunningBalance " &
                                           "FROM dbo.LedgerBook lb LEFT JOIN dbo.Customer c ON LTRIM(RTRIM(c.CustomerID))=LTRIM(RTRIM(lb.PartyID)) " &
                                           "WHERE LTRIM(RTRIM(lb.PartyID))=@Code AND lb.[Date]<DATEADD(DAY,1,@To) AND " & PartyLedgerBalanceHelper.CustomerLedgerFilterSql() & " ORDER BY lb.[Date], lb.Id", cn)
                da.SelectCommand.Parameters.AddWithValue("@Code", code)
                da.SelectCommand.Parameters.AddWithValue("@To", dtpTo.Value.Date)
                da.Fill(table)
            End Using
            ' This call runs on the still-open connection, after Fill and before the Using block
            ' closes it. That is why the connection is opened by hand.
            PartyLedgerBalanceHelper.AddMissingStatementOpenings(cn, table, False, code)
        End Using
        ' The grid and the totals both use the table this call returns, not the raw query result.
        Statement = PartyLedgerBalanceHelper.PrepareStatementPeriod(table, dtpFrom.Value, False)
        dgw.DataSource = Statement
        ' Columns are found by the SELECT aliases. Renaming an alias means changing it here, in
        ' the header list, and in the names passed to ShowMovement.
        For Each column In {"CustomerCode", "CustomerName"}
            dgw.Columns(column).Visible = False
        Next
        For Each header In {Tuple.Create("MovementDateValue", "التاريخ"), Tuple.Create("MovementType", "البيان"), Tuple.Create("LedgerNo", "رقم الحركة"),
                            Tuple.Create("ManualReference", "مرجع"), Tuple.Create("Debit", "مدين"), Tuple.Create("Credit", "دائن"), Tuple.Create("RunningBalance", "الرصيد")}
            dgw.Columns(header.Item1).HeaderText = header.Item2
        Next
        ' The date column shows a 12-hour clock with an AM/PM marker.
        dgw.Columns("MovementDateValue").DefaultCellStyle.Format = "yyyy/MM/dd hh:mm tt"
        ' The totals cover every row PrepareStatementPeriod kept, brought-forward rows included.
        ' For example, debits of 1500 and credits of 400 show a balance of 1100.
        Dim debit As Decimal = Statement.AsEnumerable().Sum(Function(r) CDec(r("Debit")))
        Dim credit As Decimal = Statement.AsEnumerable().Sum(Function(r) CDec(r("Credit")))
        lblTotals.Text = "إجمالي مدين: " & debit.ToString("N2") & "    إجمالي دائن: " & credit.ToString("N2") & "    الرصيد: " & (debit - credit).ToString("N2")
    End Sub

    Private Sub ShowMovement(sender As Object, e As DataGridViewCellEventArgs)
        ' A double-click on the header row gives RowIndex -1 and is ignored.
        If e.RowIndex < 0 Then Return
        ' The grid is bound to a DataTable, so each grid row's bound item is a DataRowView over
        ' the source row.
        Dim row As DataRow = CType(dgw.Rows(e.RowIndex).DataBoundItem, DataRowView).Row
        ' The viewer is told which columns hold the party code and name, because the statement
        ' keeps them under customer-specific names.
        LedgerMovementDetailsViewer.ShowLedgerMovementDetails(Me, False, row, "CustomerCode", "CustomerName")
    End Sub

End Class
