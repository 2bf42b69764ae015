Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' The supplier card: add a supplier with its opening balance, edit its data, or delete it
''' through the supplier status checks. The supplier list fills it for editing.
''' </summary>
Public Class frmSupplier

    ''' <summary>Clears the card for a new supplier, with the next free number as its code.</summary>
    Public Sub Reset()
        ' Every text box is emptied, including txtID and txtSupName, so ValidateCard and
        ' UpdateSupplier see no stored supplier and no earlier name until the supplier list fills
        ' the card again.
        For Each box As TextBox In {txtID, txtSupplierID, txtSupplierName, txtSupName, txtContactNo, txtEmailID, txtAddress, txtCity, txtZipCode,
                                    txtTIN, txtSTNo, txtCSTNo, txtPAN, txtAccountName, txtAccountNo, txtBank, txtBranch, txtIFSCcode, txtRemarks}
            box.Text = ""
        Next
        cmbState.Text = ""
        txtOpeningBalance.Text = "0"
        ' A new supplier's opening balance can be typed and its type chosen, and SelectedIndex 0
        ' needs the combo to already hold at least one item.
        txtOpeningBalance.ReadOnly = False
        cmbOpeningBalanceType.DropDownStyle = ComboBoxStyle.DropDownList
        cmbOpeningBalanceType.Enabled = True
        cmbOpeningBalanceType.SelectedIndex = 0
        txtCurrentCradit.Text = "0.00"
        btnSave.Enabled = True
        ' Update and Delete stay off until a stored supplier is loaded, because both read the
        ' supplier's row ID from txtID.
        btnUpdate.Enabled = False
        btnDelete.Enabled = False
        Try
            ' The shown code is only a suggestion: SaveNewSupplier takes a fresh row ID inside its
            ' own transaction, and ValidateCard rejects the typed code if another supplier has it
            ' by then.
            txtSupplierID.Text = NextSupplierDbId(Nothing, Nothing).ToString(CultureInfo.InvariantCulture)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' With no connection, it opens one and calls itself with no transaction. Inside a transaction,
    ''' the UPDLOCK and HOLDLOCK hints hold the key range until commit, so concurrent savers wait
    ''' rather than reading the same maximum. With MAX(ID)=41 the result is 42, and an empty table
    ''' gives 1.
    ''' </summary>
    Private Shared Function NextSupplierDbId(cn As SqlConnection, tr As SqlTransaction) As Integer
        If cn Is Nothing Then
            Using own As New SqlConnection(cs)
                own.Open()
                Return NextSupplierDbId(own, Nothing)
            End Using
        End If
        Using cmd As New SqlCommand("SELECT ISNULL(MAX(ID),0)+1 FROM dbo.Supplier WITH (UPDLOCK, HOLDLOCK)", cn, tr)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    Private Function CurrentUserId() As String
        ' The user label, when it is filled, wins over the runtime context. Both the audit log and
        ' the sync queue take their user from here.
        Return If(lblUser.Text.Trim() <> "", lblUser.Text.Trim(), FinanceRuntimeContext.LoggedInUserId())
    End Function

    ''' <summary>The first reason the card cannot be stored, or "".</summary>
    Friend Function ValidateCard(cn As SqlConnection, tr As SqlTransaction) As String
        ' Checks run in a fixed order and only the first failing message is returned. An empty
        ' string means the card may be stored.
        If txtSupplierID.Text.Trim() = "" Then Return "اكتب كود المورد."
        If txtSupplierName.Text.Trim() = "" Then Return "اكتب اسم المورد."
        Dim opening As Decimal
        ' The balance must parse with invariant-culture number rules and may not be negative. Its
        ' side is chosen by the type combo rather than by a sign.
        If Not Decimal.TryParse(txtOpeningBalance.Text.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, opening) OrElse opening < 0D Then
            Return "الرصيد الافتتاحي يجب أن يكون رقمًا موجبًا أو صفرًا."
        End If
        ' Stored codes are trimmed before comparing and the card's own row is excluded, so an
        ' update that keeps its code passes. For a new card txtID is empty, Val gives 0, and every
        ' row is compared.
        Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Supplier WHERE LTRIM(RTRIM(SupplierID))=@Code AND ID<>@ID", cn, tr)
            cmd.Parameters.AddWithValue("@Code", txtSupplierID.Text.Trim())
            cmd.Parameters.AddWithValue("@ID", CInt(Val(txtID.Text)))
            If CInt(cmd.ExecuteScalar()) > 0 Then Return "كود المورد مستخدم لمورد آخر."
        End Using
        Return ""
    End Function

    Private Sub AddCardParameters(cmd As SqlCommand)
        cmd.Parameters.AddWithValue("@Name", txtSupplierName.Text.Trim())
        cmd.Parameters.AddWithValue("@Address", txtAddress.Text.Trim())
        cmd.Parameters.AddWithValue("@City", txtCity.Text.Trim())
        cmd.Parameters.AddWithValue("@State", cmbState.Text.Trim())
        cmd.Parameters.AddWithValue("@ZipCode", txtZipCode.Text.Trim())
        cmd.Parameters.AddWithValue("@ContactNo", txtContactNo.Text.Trim())
        cmd.Parameters.AddWithValue("@EmailID", txtEmailID.Text.Trim())
        cmd.Parameters.AddWithValue("@Remarks", txtRemarks.Text.Trim())
        cmd.Parameters.AddWithValue("@AccountName", txtAccountName.Text.Trim())
        cmd.Parameters.AddWithValue("@AccountNumber", txtAccountNo.Text.Trim())
        cmd.Parameters.AddWithValue("@Bank", txtBank.Text.Trim())
        cmd.Parameters.AddWithValue("@Branch", txtBranch.Text.Trim())
        cmd.Parameters.AddWithValue("@IFSCCode", txtIFSCcode.Text.Trim())
        cmd.Parameters.AddWithValue("@TIN", txtTIN.Text.Trim())
        cmd.Parameters.AddWithValue("@STNo", txtSTNo.Text.Trim())
        cmd.Parameters.AddWithValue("@CST", txtCSTNo.Text.Trim())
        cmd.Parameters.AddWithValue("@PAN", txtPAN.Text.Trim())
    End Sub

    ''' <summary>
    ''' Inserts the supplier and, for a non-zero opening balance, its opening row in the supplier
    ''' ledger: credit for a balance owed to the supplier (دائن), debit otherwise.
    ''' </summary>
    Friend Function SaveNewSupplier() As Integer
        ' Returns 0 after a validation message and the new row ID on success. Database exceptions
        ' reach btnSave_Click, and disposing the uncommitted transaction rolls back any partial
        ' insert.
        Dim supplierDbId As Integer
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tr = cn.BeginTransaction()
                Dim problem = ValidateCard(cn, tr)
                If problem <> "" Then
                    tr.Rollback()
                    MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return 0
                End If
                ' The ID is taken after validation, inside the same transaction, so its range lock
                ' lasts until Commit.
                supplierDbId = NextSupplierDbId(cn, tr)
                ' ValidateCard has already parsed this same text with the same style and culture,
                ' so Parse cannot fail here.
                Dim opening As Decimal = Decimal.Parse(txtOpeningBalance.Text.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture)
                Dim openingType As String = cmbOpeningBalanceType.Text.Trim()
                Using cmd As New SqlCommand("INSERT INTO dbo.Supplier (ID, SupplierID, [Name], Address, City, State, ZipCode, ContactNo, EmailID, Remarks, AccountName, AccountNumber, Bank, Branch, IFSCCode, TIN, STNo, CST, PAN, OpeningBalance, OpeningBalanceType) " &
                                            "VALUES (@ID, @Code, @Name, @Address, @City, @State, @ZipCode, @ContactNo, @EmailID, @Remarks, @AccountName, @AccountNumber, @Bank, @Branch, @IFSCCode, @TIN, @STNo, @CST, @PAN, @Opening, @OpeningType)", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", supplierDbId)
                    cmd.Parameters.AddWithValue("@Code", txtSupplierID.Text.Trim())
                    AddCardParameters(cmd)
                    cmd.Parameters.AddWithValue("@Opening", opening)
                    cmd.Parameters.AddWithValue("@OpeningType", openingType)
                    cmd.ExecuteNonQuery()
                End Using
                ' A zero opening balance writes no ledger row.
                If opening <> 0D Then
                    ' Only the exact text "مدين" puts the amount on the debit side. Any other
                    ' combo text goes to credit, so 500 with "مدين" gives Debit 500 and Credit 0,
                    ' and otherwise Debit 0 and Credit 500.
                    Dim debitSide As Boolean = (openingType = "مدين")
                    Using cmd As New SqlCommand("INSERT INTO dbo.SupplierLedgerBook ([Date], [Name], LedgerNo, Label, Debit, Credit, PartyID) VALUES (@Date, @Name, @LedgerNo, @Label, @Debit, @Credit, @PartyID)", cn, tr)
                        cmd.Parameters.AddWithValue("@Date", Date.Now)
                        cmd.Parameters.AddWithValue("@Name", txtSupplierName.Text.Trim())
                        ' LedgerNo and PartyID both store the supplier code, not the row ID.
                        ' UpdateSupplier's rename matches ledger rows on PartyID against this
                        ' code.
                        cmd.Parameters.AddWithValue("@LedgerNo", txtSupplierID.Text.Trim())
                        cmd.Parameters.AddWithValue("@Label", PartyLedgerBalanceHelper.OpeningLedgerLabel)
                        cmd.Parameters.AddWithValue("@Debit", If(debitSide, opening, 0D))
                        cmd.Parameters.AddWithValue("@Credit", If(debitSide, 0D, opening))
                        cmd.Parameters.AddWithValue("@PartyID", txtSupplierID.Text.Trim())
                        cmd.ExecuteNonQuery()
                    End Using
                End If
                tr.Commit()
            End Using
        End Using
        ' Logging and sync run after Commit and outside the transaction. If either throws, the
        ' supplier stays saved while btnSave_Click shows the error and skips Reset.
        ModFunc.LogFunc(CurrentUserId(), "added supplier '" & txtSupplierID.Text.Trim() & "'")
        SupplierMasterSyncHelper.QueueSupplierMasterSyncForAllBranches(cs, supplierDbId, SupplierMasterSyncHelper.SupplierMasterOperationUpsert, CurrentUserId())
        Return supplierDbId
    End Function

    ''' <summary>
    ''' Stores the edited data. The code and the opening balance stay as they are; a new name is
    ''' carried to the supplier's ledger rows.
    ''' </summary>
    Friend Function UpdateSupplier() As Boolean
        ' An empty or non-numeric txtID gives 0, and the method returns False without any message.
        Dim supplierDbId As Integer = CInt(Val(txtID.Text))
        If supplierDbId <= 0 Then Return False
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tr = cn.BeginTransaction()
                Dim problem = ValidateCard(cn, tr)
                If problem <> "" Then
                    tr.Rollback()
                    MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                ' SupplierID, OpeningBalance and OpeningBalanceType are absent from the SET list,
                ' so the code and the opening balance are never changed here.
                Using cmd As New SqlCommand("UPDATE dbo.Supplier SET [Name]=@Name, Address=@Address, City=@City, State=@State, ZipCode=@ZipCode, ContactNo=@ContactNo, EmailID=@EmailID, Remarks=@Remarks, AccountName=@AccountName, AccountNumber=@AccountNumber, Bank=@Bank, Branch=@Branch, IFSCCode=@IFSCCode, TIN=@TIN, STNo=@STNo, CST=@CST, PAN=@PAN WHERE ID=@ID", cn, tr)
                    AddCardParameters(cmd)
                    cmd.Parameters.AddWithValue("@ID", supplierDbId)
                    cmd.ExecuteNonQuery()
                End Using
                ' txtSupName holds the name the card was loaded with. Ledger rows are renamed only
                ' when the name really changed, and only rows whose trimmed PartyID is the code
                ' and whose trimmed name is the old one.
                If txtSupName.Text.Trim() <> "" AndAlso txtSupName.Text.Trim() <> txtSupplierName.Text.Trim() Then
                    Using cmd As New SqlCommand("UPDATE dbo.SupplierLedgerBook SET [Name]=@Name WHERE LTRIM(RTRIM(ISNULL(PartyID,'')))=@Code AND LTRIM(RTRIM([Name]))=@OldName", cn, tr)
                        cmd.Parameters.AddWithValue("@Name", txtSupplierName.Text.Trim())
                        cmd.Parameters.AddWithValue("@Code", txtSupplierID.Text.Trim())
                        cmd.Parameters.AddWithValue("@OldName", txtSupName.Text.Trim())
                        cmd.ExecuteNonQuery()
                    End Using
                End If
                tr.Commit()
            End Using
        End Using
        ' Refreshing the old name means a second update in the same session compares against the
        ' name just stored.
        txtSupName.Text = txtSupplierName.Text.Trim()
        ModFunc.LogFunc(CurrentUserId(), "updated supplier '" & txtSupplierID.Text.Trim() & "'")
        SupplierMasterSyncHelper.QueueSupplierMasterSyncForAllBranches(cs, supplierDbId, SupplierMasterSyncHelper.SupplierMasterOperationUpsert, CurrentUserId())
        Return True
    End Function

    Private Sub frmSupplier_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The status schema is ensured before the card can be reset or deleted.
        SupplierStatusHelper.EnsureSupplierStatusSchema(cs)
        ' A card whose IDs were filled before Load keeps its data, and only an empty card gets a
        ' fresh code.
        If txtID.Text.Trim() = "" AndAlso txtSupplierID.Text.Trim() = "" Then Reset()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Reset()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            ' A result of 0 means ValidateCard already showed its message, so the card is left as
            ' typed for correction.
            If SaveNewSupplier() <= 0 Then Exit Sub
            MessageBox.Show("تم حفظ المورد.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Reset()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Try
            ' False covers both an unloaded card and a failed validation; no success message is
            ' shown for either.
            If UpdateSupplier() Then MessageBox.Show("تم تعديل بيانات المورد.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try
            If SupplierStatusHelper.TryDeleteSupplierWithChecks(Me, cs, CInt(Val(txtID.Text)), txtSupplierID.Text.Trim(), txtSupplierName.Text.Trim(), CurrentUserId()) Then
                ' txtID is read again here, before Reset empties it on the next line.
                SupplierMasterSyncHelper.QueueSupplierMasterSyncForAllBranches(cs, CInt(Val(txtID.Text)), SupplierMasterSyncHelper.SupplierMasterOperationUpsert, CurrentUserId())
                Reset()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Picks a supplier from the list, which fills this card for editing.</summary>
    Private Sub btnGetData_Click(sender As Object, e As EventArgs) Handles btnGetData.Click
        Using supplierList As New frmSupplierRecord()
            supplierList.lblSet.Text = "Supplier Entry"
            ' The list is shown modally against this card and is disposed once it closes.
            supplierList.ShowDialog(Me)
        End Using
    End Sub

    Private Sub frmSupplier_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Suppressing the key press keeps the Escape key from reaching the focused control
            ' before the card closes.
            e.SuppressKeyPress = True
            Close()
        End If
    End Sub
End Class
