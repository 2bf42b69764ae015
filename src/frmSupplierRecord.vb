' Lists suppliers in a grid and doubles as a picker for other screens. The selection mode is
' either SelectForWhatsAppOrder or the text in lblSet. LoadSuppliers is the only method that
' queries the database and refills the grid. It combines a status filter with an optional LIKE
' search on one field, and it remembers that search so reloads after edit, stop, delete, restore
' or filter changes repeat it. Each row's status code is stored in its Tag, which drives row
' colouring and the action buttons' enabled state and captions. Selecting a row returns the name
' and mobile to a caller, opens a modal editor, or pushes the row into the supplier, payment or
' purchase form.
Imports System.Data.SqlClient

Public Class frmSupplierRecord
    ''' <summary>
    ''' When True, choosing a row checks the mobile number and closes the form with DialogResult.OK,
    ''' leaving the chosen name and mobile in the two properties below for the caller to read; it
    ''' also turns management mode off.
    ''' </summary>
    Public Property SelectForWhatsAppOrder As Boolean = False
    Public Property SelectedOrderSupplierName As String = ""
    Public Property SelectedOrderSupplierMobile As String = ""
    ''' <summary>
    ''' Built in the constructor with RunLiveSupplierSearch as its callback, watching the code, name
    ''' and contact boxes and btnReset.
    ''' </summary>
    Private _lookupTrigger As LookupSearchTrigger
    Dim num1, num2, num3 As Decimal
    Dim str As String
    ''' <summary>
    ''' These codes match the CASE expression in LoadSuppliers, where the deleted flag is tested
    ''' first, so a supplier that is both deleted and stopped gets 2.
    ''' </summary>
    Private Const SupplierStatusActive As Integer = 0
    Private Const SupplierStatusStopped As Integer = 1
    Private Const SupplierStatusDeleted As Integer = 2
    ''' <summary>
    ''' Nothing means no search field; together with _lastSearchValue it holds the last query
    ''' LoadSuppliers ran, used to skip repeated live searches and to rerun the same search after
    ''' changes.
    ''' </summary>
    Private _lastSearchField As SupplierSearchField? = Nothing
    Private _lastSearchValue As String = ""
    ''' <summary>
    ''' Set by Reset when it loads data before the form's handle exists, so Load can skip a second
    ''' query; Load clears it again.
    ''' </summary>
    Private _loadedByResetBeforeShow As Boolean = False
    ''' <summary>
    ''' Each value selects the column used in both the LIKE clause and the ORDER BY in
    ''' LoadSuppliers.
    ''' </summary>
    Private Enum SupplierSearchField
        SupplierCode
        SupplierName
        City
        ContactNo
    End Enum

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Must follow InitializeComponent because the text boxes and button passed in are created
        ' there.
        _lookupTrigger = New LookupSearchTrigger(Me, AddressOf RunLiveSupplierSearch, Function() True, New TextBoxBase() {txtSupplierCode, txtSupplierName, txtContactNo}, btnReset, Nothing)
    End Sub
    ''' <summary>
    ''' Chooses the field by focus first, then by the first non-empty box in the order code, name,
    ''' contact. Example: grid focused, code box empty, name box "al" gives a Name LIKE '%al%'
    ''' search.
    ''' </summary>
    Private Sub RunLiveSupplierSearch()
        Dim searchField As SupplierSearchField? = Nothing
        Dim searchValue As String = ""
        If txtSupplierCode.Focused OrElse (Not txtSupplierName.Focused AndAlso Not txtContactNo.Focused AndAlso txtSupplierCode.Text.Trim() <> "") Then
            searchField = SupplierSearchField.SupplierCode
            searchValue = txtSupplierCode.Text
        ElseIf txtSupplierName.Focused OrElse (Not txtContactNo.Focused AndAlso txtSupplierName.Text.Trim() <> "") Then
            searchField = SupplierSearchField.SupplierName
            searchValue = txtSupplierName.Text
        ElseIf txtContactNo.Focused OrElse txtContactNo.Text.Trim() <> "" Then
            searchField = SupplierSearchField.ContactNo
            searchValue = txtContactNo.Text
        End If

        ' Whitespace-only input becomes "no search". This matches the state LoadSuppliers stores
        ' after an unfiltered load, so an already full list is not queried again.
        If searchValue.Trim() = "" Then
            searchField = Nothing
            searchValue = ""
        End If

        ' Skips the database when the field and text equal the last query, so repeated triggers
        ' with unchanged input cost nothing.
        If Nullable.Equals(searchField, _lastSearchField) AndAlso searchValue = _lastSearchValue Then Exit Sub
        LoadSuppliers(searchField, searchValue)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Values in Column9 are compared as plain strings with the current culture; other columns keep
    ''' the grid's default sort.
    ''' </summary>
    Private Sub dgw_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles dgw.SortCompare
        If e.Column Is Column9 Then
            e.SortResult = String.Compare(Convert.ToString(e.CellValue1), Convert.ToString(e.CellValue2), StringComparison.CurrentCulture)
            e.Handled = True
        End If
    End Sub

    Private Sub UpdateSupplierCountLabel()
        If lblSupplierCount Is Nothing Then Exit Sub
        ' Counts every row in the grid; N0 adds group separators, so 1234 rows show as 1,234 in
        ' most cultures.
        lblSupplierCount.Text = "عدد الموردين: " & dgw.Rows.Count.ToString("N0")
    End Sub

    ''' <summary>
    ''' Selects row 0 and moves the current cell onto its first visible column, so CurrentRow and
    ''' the selection agree for the Enter key and the action buttons.
    ''' </summary>
    Private Sub SelectFirstSupplierRow()
        If dgw.Rows.Count <= 0 Then Exit Sub

        dgw.ClearSelection()
        dgw.Rows(0).Selected = True

        For Each column As DataGridViewColumn In dgw.Columns
            If column.Visible Then
                dgw.CurrentCell = dgw.Rows(0).Cells(column.Index)
                Exit For
            End If
        Next

        ' Fallback when no visible column gave a current cell: column 1, or column 0 if the grid
        ' has only one column.
        If dgw.CurrentCell Is Nothing AndAlso dgw.Columns.Count > 0 Then
            dgw.CurrentCell = dgw.Rows(0).Cells(Math.Min(1, dgw.Columns.Count - 1))
        End If
    End Sub

    ''' <summary>
    ''' Management mode means any lblSet text other than the four picker contexts, including empty
    ''' text, and no WhatsApp picking; it enables the action panel and makes selection open the
    ''' editor.
    ''' </summary>
    Private Function IsManagementMode() As Boolean
        If SelectForWhatsAppOrder Then Return False
        Dim currentSet As String = lblSet.Text.Trim()
        If currentSet = "Purchase" OrElse currentSet = "Stock Entry" OrElse
           currentSet = "Payment" OrElse currentSet = "Supplier Entry" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns the WHERE fragment. Purchase and Stock Entry see only active suppliers; the other
    ''' picker modes hide only deleted ones; management mode follows the two check boxes.
    ''' </summary>
    Private Function BuildSupplierStatusFilter() As String
        Dim currentSet As String = lblSet.Text.Trim()
        If currentSet = "Purchase" OrElse currentSet = "Stock Entry" Then
            Return "ISNULL(IsDeleted,0)=0 AND ISNULL(IsStopped,0)=0"
        ElseIf Not IsManagementMode() Then
            Return "ISNULL(IsDeleted,0)=0"
        End If

        Dim parts As New List(Of String)
        If Not chkShowDeleted.Checked Then
            parts.Add("ISNULL(IsDeleted,0)=0")
        End If
        If Not chkShowStopped.Checked Then
            ' Deleted rows are exempt from this clause, so the deleted check box alone decides
            ' them: with deleted shown and stopped hidden, a supplier flagged both deleted and
            ' stopped still appears.
            parts.Add("(ISNULL(IsStopped,0)=0 OR ISNULL(IsDeleted,0)=1)")
        End If
        ' With both boxes checked, "1=1" keeps the WHERE valid and lets LoadSuppliers append its
        ' AND search clause.
        Return If(parts.Count = 0, "1=1", String.Join(" AND ", parts))
    End Function

    ''' <summary>
    ''' The Tag is read back by GetSupplierRowStatus. Active rows keep the default style, and each
    ''' load re-adds its rows, so no style reset is needed.
    ''' </summary>
    Private Sub ApplySupplierRowStatus(row As DataGridViewRow, status As Integer)
        row.Tag = status
        Select Case status
            Case SupplierStatusDeleted
                row.DefaultCellStyle.BackColor = Color.Gainsboro
                row.DefaultCellStyle.ForeColor = Color.DimGray
            Case SupplierStatusStopped
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 224, 178)
                row.DefaultCellStyle.ForeColor = Color.SaddleBrown
        End Select
    End Sub

    ''' <summary>
    ''' The search is stored before the Try, so a later reload repeats it even if this query fails.
    ''' </summary>
    Private Sub LoadSuppliers(Optional ByVal searchField As SupplierSearchField? = Nothing, Optional ByVal searchValue As String = "")
        _lastSearchField = searchField
        _lastSearchValue = If(searchValue, "")
        Try
            ' Called before every query, ahead of the SQL below that reads IsDeleted and
            ' IsStopped.
            SupplierStatusHelper.EnsureSupplierStatusSchema(Cs)
            pnlSupplierActions.Enabled = IsManagementMode()
            con = New SqlConnection(Cs)
            con.Open()
            ' Column order 0 to 22 must match the grid's columns and the cell indexes used in
            ' FillSupplierEditor and SelectCurrentSupplier. The balance is the sum of Credit minus
            ' the sum of Debit per trimmed PartyID, joined on the trimmed SupplierID. A term from
            ' BranchPartyBalanceHelper is added to it. Example: credits 500 and debits 200 give
            ' 300; suppliers with no ledger rows start from 0.
            Dim sql As String =
                "SELECT RTRIM(ID),RTRIM(SupplierID),RTRIM([Name])," &
                " ISNULL(lb.Balance,0)" & BranchPartyBalanceHelper.BranchPartyBalanceSqlTerm(Cs, "S", "Supplier.SupplierID") & " AS CurrentBalance," &
                " RTRIM(Address),RTRIM(City),RTRIM(State),RTRIM(ZipCode)," &
                " RTRIM(ContactNo), RTRIM(EmailID),RTRIM(TIN),RTRIM(STNo),RTRIM(CST),RTRIM(PAN)," &
                "RTRIM(AccountName),RTRIM(AccountNumber),RTRIM(Bank),RTRIM(Branch),RTRIM(IFSCCode)," &
                "OpeningBalance,RTRIM(OpeningBalanceType),RTRIM(Remarks)," &
                " CASE WHEN ISNULL(IsDeleted,0)=1 THEN 2 WHEN ISNULL(IsStopped,0)=1 THEN 1 ELSE 0 END AS SupplierStatus" &
                " FROM Supplier" &
                " LEFT JOIN (SELECT LTRIM(RTRIM(ISNULL(PartyID,''))) AS PartyKey, SUM(ISNULL(Credit,0)) - SUM(ISNULL(Debit,0)) AS Balance" &
                " FROM SupplierLedgerBook GROUP BY LTRIM(RTRIM(ISNULL(PartyID,'')))) lb ON lb.PartyKey = LTRIM(RTRIM(ISNULL(Supplier.SupplierID,'')))" &
                "  WHERE " & BuildSupplierStatusFilter()
            ' The search clause is ANDed after the status filter and orders by the searched
            ' column; with no search the list is ordered by name.
            Select Case searchField
                Case SupplierSearchField.SupplierCode
                    sql &= " AND SupplierID LIKE @search ORDER BY SupplierID"
                Case SupplierSearchField.SupplierName
                    sql &= " AND [Name] LIKE @search ORDER BY [Name]"
                Case SupplierSearchField.City
                    sql &= " AND City LIKE @search ORDER BY City"
                Case SupplierSearchField.ContactNo
                    sql &= " AND ContactNo LIKE @search ORDER BY ContactNo"
                Case Else
                    sql &= " ORDER BY [Name]"
            End Select
            cmd = New SqlCommand(sql, con)
            If searchField.HasValue Then
                ' The trimmed text is wrapped in % for a contains match and sent as a parameter;
                ' "01" becomes "%01%". No parameter is added when there is no search field,
                ' because no clause uses it.
                cmd.Parameters.AddWithValue("@search", "%" & searchValue.Trim() & "%")
            End If
            ' With CloseConnection, closing the reader also closes the connection.
            rdr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            ' The grid is cleared only after the query has executed, so a failing query leaves the
            ' previous rows on screen.
            dgw.Rows.Clear()
            While rdr.Read
                ' The balance is converted with Val, rounded to two places and shown as text, so
                ' 1234.567 becomes "1234.57". Column 22, the status, is not displayed and goes
                ' into the row's Tag instead.
                Dim i = dgw.Rows.Add(rdr(0), rdr(1), rdr(2), Math.Round(CDec(Val(rdr(3))), 2).ToString("0.00"), rdr(4), rdr(5), rdr(6), rdr(7), rdr(8), rdr(9), rdr(10), rdr(11), rdr(12), rdr(13), rdr(14), rdr(15), rdr(16), rdr(17), rdr(18), rdr(19), rdr(20), rdr(21))
                ApplySupplierRowStatus(dgw.Rows(i), Convert.ToInt32(rdr(22)))
            End While
            ' Order matters: the first row must be current before the action buttons read it.
            UpdateSupplierCountLabel()
            SelectFirstSupplierRow()
            UpdateSupplierActionButtons()
            con.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on both paths, so the reader and connection are closed after an error too.
            If rdr IsNot Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
            If con IsNot Nothing Then con.Close()
        End Try
    End Sub

    ''' <summary>
    ''' An unfiltered load, which also resets the remembered search to none.
    ''' </summary>
    Public Sub Getdata()
        LoadSuppliers()
    End Sub
    ''' <summary>
    ''' After the modal add dialog closes, Reset(True) clears the search boxes and reloads
    ''' everything, so a newly added supplier is listed.
    ''' </summary>
    Private Sub BtnAddSup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddSup.Click
        Try
            Using editor As New frmSupplier()
                editor.lblUser.Text = FinanceRuntimeContext.LoggedInUserId()
                editor.Reset()
                editor.ShowDialog(Me)
            End Using
            Reset(True)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "إضافة مورد", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub frmLogs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' KeyPreview lets the form-level KeyDown handler see Escape before child controls do.
        KeyPreview = True
        If Not _loadedByResetBeforeShow Then
            Getdata()
        End If
        _loadedByResetBeforeShow = False
        Me.ActiveControl = txtSupplierName
        txtSupplierName.Focus()
        txtSupplierName.SelectAll()
    End Sub

    ''' <summary>
    ''' Bound to MouseDoubleClick, so only a double click picks a row.
    ''' </summary>
    Private Sub dgw_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgw.MouseDoubleClick
        SelectCurrentSupplier()
    End Sub

    ''' <summary>
    ''' Uses the selected row, or else the current row. WhatsApp mode is checked first, then
    ''' management mode, then the lblSet contexts.
    ''' </summary>
    Private Sub SelectCurrentSupplier()
        Try
            If dgw.Rows.Count > 0 Then
                Dim dr As DataGridViewRow = Nothing
                If dgw.SelectedRows.Count > 0 Then
                    dr = dgw.SelectedRows(0)
                ElseIf dgw.CurrentRow IsNot Nothing Then
                    dr = dgw.CurrentRow
                End If
                If dr Is Nothing Then Exit Sub

                If SelectForWhatsAppOrder Then
                    SelectedOrderSupplierName = Convert.ToString(dr.Cells(2).Value).Trim()
                    SelectedOrderSupplierMobile = Convert.ToString(dr.Cells(8).Value).Trim()
                    Dim waSettings = WhatsAppHelper.LoadWhatsAppSettingsFromIni()
                    ' Cell 8 holds ContactNo. If the settings have no country code, "20" is used.
                    ' An invalid number keeps the form open so another supplier can be chosen.
                    If Not WhatsAppHelper.IsValidWhatsAppNumber(If(waSettings.CountryCode, "20"), SelectedOrderSupplierMobile) Then
                        MessageBox.Show("رقم موبايل المورد غير موجود أو غير صالح. حدّث رقم المورد أو اختر موردًا آخر.", "طلب واتس اب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                    Exit Sub
                End If

                If IsManagementMode() Then
                    OpenSupplierEditor(dr)
                    Exit Sub
                End If

                ' Fills the shared frmSupplier instance with the same fields and locks as
                ' FillSupplierEditor. lblSet is then emptied.
                If lblSet.Text = "Supplier Entry" Then
                    frmSupplier.Show()
                    Me.Close()
                    frmSupplier.txtID.Text = dr.Cells(0).Value.ToString
                    frmSupplier.txtSupplierID.Text = dr.Cells(1).Value.ToString
                    frmSupplier.txtSupplierName.Text = dr.Cells(2).Value.ToString
                    frmSupplier.txtSupName.Text = dr.Cells(2).Value.ToString
                    frmSupplier.txtCurrentCradit.Text = Val(dr.Cells(3).Value).ToString("0.00")
                    frmSupplier.txtAddress.Text = dr.Cells(4).Value.ToString
                    frmSupplier.txtCity.Text = dr.Cells(5).Value.ToString
                    frmSupplier.cmbState.Text = dr.Cells(6).Value.ToString
                    frmSupplier.txtZipCode.Text = dr.Cells(7).Value.ToString
                    frmSupplier.txtContactNo.Text = dr.Cells(8).Value.ToString
                    frmSupplier.txtEmailID.Text = dr.Cells(9).Value.ToString
                    frmSupplier.txtTIN.Text = dr.Cells(10).Value.ToString
                    frmSupplier.txtSTNo.Text = dr.Cells(11).Value.ToString
                    frmSupplier.txtCSTNo.Text = dr.Cells(12).Value.ToString
                    frmSupplier.txtPAN.Text = dr.Cells(13).Value.ToString
                    frmSupplier.txtAccountName.Text = dr.Cells(14).Value.ToString
                    frmSupplier.txtAccountNo.Text = dr.Cells(15).Value.ToString
                    frmSupplier.txtBank.Text = dr.Cells(16).Value.ToString
                    frmSupplier.txtBranch.Text = dr.Cells(17).Value.ToString
                    frmSupplier.txtIFSCcode.Text = dr.Cells(18).Value.ToString
                    frmSupplier.txtOpeningBalance.Text = dr.Cells(19).Value.ToString
                    frmSupplier.cmbOpeningBalanceType.DropDownStyle = ComboBoxStyle.DropDown
                    frmSupplier.cmbOpeningBalanceType.Text = dr.Cells(20).Value.ToString
                    frmSupplier.txtRemarks.Text = dr.Cells(21).Value.ToString
                    frmSupplier.btnUpdate.Enabled = True
                    frmSupplier.btnDelete.Enabled = True
                    frmSupplier.btnSave.Enabled = False
                    frmSupplier.cmbOpeningBalanceType.Enabled = False
                    frmSupplier.txtOpeningBalance.ReadOnly = True
                    lblSet.Text = ""
                End If

                ' Passes id, code, name, address, city and contact to the payment form, then calls
                ' its GetSupplierBalance.
                If lblSet.Text = "Payment" Then
                    frmPayment.Show()
                    Me.Close()
                    frmPayment.txtSup_ID.Text = dr.Cells(0).Value.ToString
                    frmPayment.txtSupplierID.Text = dr.Cells(1).Value.ToString
                    frmPayment.txtSupplierName.Text = dr.Cells(2).Value.ToString
                    frmPayment.txtAddress.Text = dr.Cells(4).Value.ToString
                    frmPayment.txtCity.Text = dr.Cells(5).Value.ToString
                    frmPayment.txtContactNo.Text = dr.Cells(8).Value.ToString
                    frmPayment.GetSupplierBalance()
                    lblSet.Text = ""
                End If

                If lblSet.Text = "Purchase" Then
                    ' If no purchase form is resolved, the picker stays open; otherwise the
                    ' supplier is passed through ApplySelectedSupplier.
                    Dim purchaseEntryForm As frmPurchaseEntry = PurchaseEntryManager.ResolvePurchaseEntry(Me.Owner, FinanceRuntimeContext.LoggedInUserId(), FinanceRuntimeContext.LoggedInUserType(), True)
                    If purchaseEntryForm Is Nothing Then Exit Sub
                    purchaseEntryForm.Show()
                    Me.Close()
                    purchaseEntryForm.ApplySelectedSupplier(
                        dr.Cells(0).Value.ToString,
                        dr.Cells(1).Value.ToString,
                        dr.Cells(2).Value.ToString,
                        dr.Cells(4).Value.ToString,
                        dr.Cells(8).Value.ToString)
                    lblSet.Text = ""
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same precedence as SelectCurrentSupplier and returns Nothing when the grid has no
    ''' current row.
    ''' </summary>
    Private Function GetCurrentSupplierRow() As DataGridViewRow
        If dgw.SelectedRows.Count > 0 Then Return dgw.SelectedRows(0)
        Return dgw.CurrentRow
    End Function

    ''' <summary>
    ''' A missing row or an untagged row counts as active.
    ''' </summary>
    Private Function GetSupplierRowStatus(row As DataGridViewRow) As Integer
        If row Is Nothing OrElse row.Tag Is Nothing Then Return SupplierStatusActive
        Return CInt(row.Tag)
    End Function

    ''' <summary>
    ''' Deleted rows can only be restored, not edited or stopped. The stop and delete captions
    ''' switch to their undo wording for stopped and deleted rows. With no row, all three buttons
    ''' are disabled.
    ''' </summary>
    Private Sub UpdateSupplierActionButtons()
        Dim row = GetCurrentSupplierRow()
        Dim status = GetSupplierRowStatus(row)
        btnEditSupplier.Enabled = row IsNot Nothing AndAlso status <> SupplierStatusDeleted
        btnStopSupplier.Enabled = row IsNot Nothing AndAlso status <> SupplierStatusDeleted
        btnStopSupplier.Text = If(status = SupplierStatusStopped, "إعادة التعامل", "إيقاف التعامل")
        btnDeleteSupplier.Enabled = row IsNot Nothing
        btnDeleteSupplier.Text = If(status = SupplierStatusDeleted, "استرجاع", "حذف")
    End Sub

    Private Sub ReloadSuppliersKeepingSearch()
        LoadSuppliers(_lastSearchField, _lastSearchValue)
    End Sub

    ''' <summary>
    ''' Deleted suppliers are refused here as well as by the disabled button. The grid reloads with
    ''' the same search after the dialog closes, whatever its result.
    ''' </summary>
    Private Sub OpenSupplierEditor(dr As DataGridViewRow)
        If dr Is Nothing Then Exit Sub
        If GetSupplierRowStatus(dr) = SupplierStatusDeleted Then
            MessageBox.Show("المورد محذوف. استرجعه أولًا لو عايز تعدّله.", "تعديل مورد", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Using editor As New frmSupplier()
            editor.lblUser.Text = FinanceRuntimeContext.LoggedInUserId()
            FillSupplierEditor(editor, dr)
            editor.ShowDialog(Me)
        End Using
        ReloadSuppliersKeepingSearch()
    End Sub

    ''' <summary>
    ''' Cell indexes follow the SQL column order. Opening balance and its type are locked, and Save
    ''' is off while Update and Delete are on, so the editor treats the row as an existing supplier.
    ''' </summary>
    Private Sub FillSupplierEditor(editor As frmSupplier, dr As DataGridViewRow)
        editor.txtID.Text = dr.Cells(0).Value.ToString
        editor.txtSupplierID.Text = dr.Cells(1).Value.ToString
        editor.txtSupplierName.Text = dr.Cells(2).Value.ToString
        editor.txtSupName.Text = dr.Cells(2).Value.ToString
        editor.txtCurrentCradit.Text = Val(dr.Cells(3).Value).ToString("0.00")
        editor.txtAddress.Text = dr.Cells(4).Value.ToString
        editor.txtCity.Text = dr.Cells(5).Value.ToString
        editor.cmbState.Text = dr.Cells(6).Value.ToString
        editor.txtZipCode.Text = dr.Cells(7).Value.ToString
        editor.txtContactNo.Text = dr.Cells(8).Value.ToString
        editor.txtEmailID.Text = dr.Cells(9).Value.ToString
        editor.txtTIN.Text = dr.Cells(10).Value.ToString
        editor.txtSTNo.Text = dr.Cells(11).Value.ToString
        editor.txtCSTNo.Text = dr.Cells(12).Value.ToString
        editor.txtPAN.Text = dr.Cells(13).Value.ToString
        editor.txtAccountName.Text = dr.Cells(14).Value.ToString
        editor.txtAccountNo.Text = dr.Cells(15).Value.ToString
        editor.txtBank.Text = dr.Cells(16).Value.ToString
        editor.txtBranch.Text = dr.Cells(17).Value.ToString
        editor.txtIFSCcode.Text = dr.Cells(18).Value.ToString
        editor.txtOpeningBalance.Text = dr.Cells(19).Value.ToString
        ' DropDown style lets the combo show any stored text, not only its list items.
        editor.cmbOpeningBalanceType.DropDownStyle = ComboBoxStyle.DropDown
        editor.cmbOpeningBalanceType.Text = dr.Cells(20).Value.ToString
        editor.txtRemarks.Text = dr.Cells(21).Value.ToString
        editor.btnUpdate.Enabled = True
        editor.btnDelete.Enabled = True
        editor.btnSave.Enabled = False
        editor.cmbOpeningBalanceType.Enabled = False
        editor.txtOpeningBalance.ReadOnly = True
    End Sub

    Private Sub btnEditSupplier_Click(sender As Object, e As EventArgs) Handles btnEditSupplier.Click
        OpenSupplierEditor(GetCurrentSupplierRow())
    End Sub

    ''' <summary>
    ''' Toggles the stopped flag after a Yes confirmation; newState is True unless the row is
    ''' already stopped. Cell 0 gives the row id through Val, and the supplier code in cell 1 goes
    ''' to the log.
    ''' </summary>
    Private Sub btnStopSupplier_Click(sender As Object, e As EventArgs) Handles btnStopSupplier.Click
        Dim dr = GetCurrentSupplierRow()
        If dr Is Nothing Then Exit Sub
        Dim supplierRowId As Integer = CInt(Val(dr.Cells(0).Value))
        Dim supplierName As String = Convert.ToString(dr.Cells(2).Value).Trim()
        Dim newState As Boolean = (GetSupplierRowStatus(dr) <> SupplierStatusStopped)
        Dim msg = If(newState,
            "إيقاف التعامل مع المورد «" & supplierName & "»؟" & vbCrLf &
            "مش هيظهر في اختيار المورد في المشتريات، وحساباته وحركاته القديمة هتفضل زي ما هي.",
            "إعادة التعامل مع المورد «" & supplierName & "»؟")
        If MessageBox.Show(msg, "الموردين", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        Try
            SupplierStatusHelper.SetSupplierStopped(Cs, supplierRowId, newState)
            ModFunc.LogFunc(FinanceRuntimeContext.LoggedInUserId(), If(newState, "stopped", "re-activated") & " supplier '" & Convert.ToString(dr.Cells(1).Value).Trim() & "'")
            ReloadSuppliersKeepingSearch()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الموردين", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A deleted row is restored after confirmation. Otherwise TryDeleteSupplierWithChecks decides,
    ''' and the grid reloads only when it returns True.
    ''' </summary>
    Private Sub btnDeleteSupplier_Click(sender As Object, e As EventArgs) Handles btnDeleteSupplier.Click
        Dim dr = GetCurrentSupplierRow()
        If dr Is Nothing Then Exit Sub
        Dim supplierRowId As Integer = CInt(Val(dr.Cells(0).Value))
        Dim supplierId As String = Convert.ToString(dr.Cells(1).Value).Trim()
        Dim supplierName As String = Convert.ToString(dr.Cells(2).Value).Trim()
        Try
            If GetSupplierRowStatus(dr) = SupplierStatusDeleted Then
                If MessageBox.Show("استرجاع المورد «" & supplierName & "»؟", "الموردين", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
                SupplierStatusHelper.SetSupplierDeleted(Cs, supplierRowId, False)
                ModFunc.LogFunc(FinanceRuntimeContext.LoggedInUserId(), "restored supplier '" & supplierId & "'")
                ReloadSuppliersKeepingSearch()
                Exit Sub
            End If

            If SupplierStatusHelper.TryDeleteSupplierWithChecks(Me, Cs, supplierRowId, supplierId, supplierName, FinanceRuntimeContext.LoggedInUserId()) Then
                ReloadSuppliersKeepingSearch()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الموردين", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Ignores changes raised before the handle exists, such as while controls are initialised;
    ''' Load does the first query.
    ''' </summary>
    Private Sub SupplierStatusFilter_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowStopped.CheckedChanged, chkShowDeleted.CheckedChanged
        If Not Me.IsHandleCreated Then Exit Sub
        ReloadSuppliersKeepingSearch()
    End Sub

    Private Sub dgw_SelectionChanged(sender As Object, e As EventArgs) Handles dgw.SelectionChanged
        UpdateSupplierActionButtons()
    End Sub


    ''' <summary>
    ''' Draws the 1-based row number in the row header. The header widens to fit the text plus 20
    ''' pixels but never shrinks. Example: row index 99 prints "100", 15 pixels in from the row's
    ''' left edge and centred vertically.
    ''' </summary>
    Private Sub dgw_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dgw.RowPostPaint
        Dim rowsNo As String = (e.RowIndex + 1).ToString()
        Dim sizeF As SizeF = e.Graphics.MeasureString(rowsNo, Me.Font)
        If dgw.RowHeadersWidth < Convert.ToInt32((sizeF.Width + 20)) Then
            dgw.RowHeadersWidth = Convert.ToInt32((sizeF.Width + 20))
        End If
        Dim b As Brush = SystemBrushes.ControlText
        e.Graphics.DrawString(rowsNo, Me.Font, b, e.RowBounds.Location.X + 15, e.RowBounds.Location.Y + ((e.RowBounds.Height - sizeF.Height) / 2))
    End Sub

    ''' <summary>
    ''' Clears the search boxes, then either reloads all suppliers or calls
    ''' ReportProductFilters.ClearReportGrids. The flag is True only when this runs before the
    ''' handle is created, so Load then skips its own query.
    ''' </summary>
    Public Sub Reset(Optional loadData As Boolean = True)
        If txtSupplierCode IsNot Nothing Then txtSupplierCode.Text = ""
        txtSupplierName.Text = ""
        txtContactNo.Text = ""
        If loadData Then
            Getdata()
        Else
            ReportProductFilters.ClearReportGrids(Me)
        End If
        _loadedByResetBeforeShow = Not Me.IsHandleCreated
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Reset(True)
    End Sub

    Private Sub btnExportExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportExcel.Click
        ModFunc.ExportExcel(dgw)
    End Sub

    ''' <summary>
    ''' Uses the same field choice as RunLiveSupplierSearch, but always queries, even when the input
    ''' matches the last search.
    ''' </summary>
    Private Sub RunCurrentSupplierSearch()
        If txtSupplierCode.Focused Then
            LoadSuppliers(SupplierSearchField.SupplierCode, txtSupplierCode.Text)
        ElseIf txtSupplierName.Focused Then
            LoadSuppliers(SupplierSearchField.SupplierName, txtSupplierName.Text)
        ElseIf txtContactNo.Focused Then
            LoadSuppliers(SupplierSearchField.ContactNo, txtContactNo.Text)
        ElseIf txtSupplierCode.Text.Trim() <> "" Then
            LoadSuppliers(SupplierSearchField.SupplierCode, txtSupplierCode.Text)
        ElseIf txtSupplierName.Text.Trim() <> "" Then
            LoadSuppliers(SupplierSearchField.SupplierName, txtSupplierName.Text)
        ElseIf txtContactNo.Text.Trim() <> "" Then
            LoadSuppliers(SupplierSearchField.ContactNo, txtContactNo.Text)
        Else
            LoadSuppliers()
        End If
    End Sub

    ''' <summary>
    ''' Enter searches and moves focus to the grid when it has rows, so a second Enter picks the
    ''' first supplier; Escape closes the form.
    ''' </summary>
    Private Sub SupplierSearchBox_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSupplierName.KeyDown, txtSupplierCode.KeyDown, txtContactNo.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            RunCurrentSupplierSearch()
            If dgw.Rows.Count > 0 Then dgw.Focus()
        ElseIf e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Suppressing Enter stops the grid's default move to the next row, so the highlighted supplier
    ''' is the one picked.
    ''' </summary>
    Private Sub dgw_KeyDown(sender As Object, e As KeyEventArgs) Handles dgw.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SelectCurrentSupplier()
        ElseIf e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reached through KeyPreview, so Escape closes the form from any control.
    ''' </summary>
    Private Sub frmSupplierRecord_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            Me.Close()
        End If
    End Sub
End Class
