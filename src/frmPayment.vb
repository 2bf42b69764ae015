Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Supplier payment voucher (سند دفع): a Payment row and the matching debit in the supplier's
''' ledger. The supplier list fills the supplier fields.
''' </summary>
Public Class frmPayment
    ''' <summary>
    ''' Written as the Label of the supplier ledger row, so ledger entries from this form carry this
    ''' text.
    ''' </summary>
    Public Const PaymentLedgerLabel As String = "سند دفع"
    ''' <summary>
    ''' Reset selects this item, so every new voucher starts with this payment mode.
    ''' </summary>
    Public Const CashPaymentMode As String = "نقدا"

    ''' <summary>Shows the selected supplier's current balance (what is owed to it).</summary>
    Public Sub GetSupplierBalance()
        Try
            ' The balance is looked up by the text in txtSupplierID, not by the numeric txtSup_ID.
            ' On any failure the box shows 0.00 and the error is displayed.
            txtBalance.Text = PurchaseEntryManager.SupplierLedgerBalance(cs, txtSupplierID.Text).ToString("0.00")
        Catch ex As Exception
            txtBalance.Text = "0.00"
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub Reset()
        ' Both supplier ID boxes are cleared, so ValidatePayment rejects a save until a supplier
        ' is picked again.
        For Each box As TextBox In {txtSup_ID, txtSupplierID, txtSupplierName, txtAddress, txtCity, txtContactNo, txtRemarks}
            box.Text = ""
        Next
        txtBalance.Text = "0.00"
        txtAmount.Text = "0"
        dtpDate.Value = Date.Now
        cmbPaymentMode.SelectedItem = CashPaymentMode
        Try
            ' The number shown here is only a preview read on its own connection. SavePayment
            ' reads the number again inside its transaction, so the stored number can differ if
            ' another payment is saved in between.
            txtTransactionID.Text = FormatTransactionId(NextPaymentId(Nothing, Nothing))
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Shared Function FormatTransactionId(paymentId As Integer) As String
        ' For example, ID 42 gives "SP-42". The same text is used as the Payment TransactionID and
        ' as the ledger LedgerNo.
        Return "SP-" & paymentId.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Function NextPaymentId(cn As SqlConnection, tr As SqlTransaction) As Integer
        ' With no connection given, the method opens its own and calls itself once with it and no
        ' transaction.
        If cn Is Nothing Then
            Using own As New SqlConnection(cs)
                own.Open()
                Return NextPaymentId(own, Nothing)
            End Using
        End If
        ' ISNULL makes an empty table start at 1. Otherwise the result is the highest T_ID plus
        ' one, so 41 gives 42. Inside a transaction, UPDLOCK and HOLDLOCK keep the rows read
        ' locked until commit, so two concurrent saves cannot both read 41.
        Using cmd As New SqlCommand("SELECT ISNULL(MAX(T_ID),0)+1 FROM dbo.Payment WITH (UPDLOCK, HOLDLOCK)", cn, tr)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>The first reason the voucher cannot be saved, or "".</summary>
    Friend Function ValidatePayment() As String
        ' Val gives 0 for empty or non-numeric text, so a missing supplier fails here.
        If CInt(Val(txtSup_ID.Text)) <= 0 Then Return "اختر المورد أولاً."
        If cmbPaymentMode.SelectedIndex < 0 Then Return "اختر طريقة الدفع."
        Dim amount As Decimal
        ' The invariant culture reads "." as the decimal point and allows group separators, so
        ' "1,250.50" passes. An empty box, zero and negative amounts are rejected.
        If Not Decimal.TryParse(txtAmount.Text.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, amount) OrElse amount <= 0D Then
            Return "اكتب مبلغًا أكبر من صفر."
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Saves the Payment row (in the open shift of this till, if any) and debits the supplier's
    ''' ledger with the amount under the voucher number. Returns the new T_ID, or 0.
    ''' </summary>
    Friend Function SavePayment() As Integer
        Dim problem = ValidatePayment()
        If problem <> "" Then
            MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End If
        Dim userId As String = If(lblUser.Text.Trim() <> "", lblUser.Text.Trim(), FinanceRuntimeContext.LoggedInUserId())
        ' Math.Round uses banker's rounding by default, so 12.345 is stored as 12.34 and 12.355 as
        ' 12.36.
        Dim amount As Decimal = Math.Round(Decimal.Parse(txtAmount.Text.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture), 2)
        PosShiftHelper.EnsurePosShiftSchema(cs)
        ' The open shift is looked up before the transaction starts. When no shift is found,
        ' ShiftID is stored as NULL.
        Dim shiftId As Integer? = PosShiftHelper.GetCurrentOpenShiftId(cs, FinanceRuntimeContext.CurrentPosPointId)
        Dim paymentId As Integer
        Dim transactionId As String
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tr = cn.BeginTransaction()
                ' The ID is taken within the same transaction as the inserts, so its lock lasts
                ' until the commit.
                paymentId = NextPaymentId(cn, tr)
                transactionId = FormatTransactionId(paymentId)
                Using cmd As New SqlCommand("INSERT INTO dbo.Payment (T_ID, TransactionID, [Date], PaymentMode, SupplierID, Amount, Remarks, ShiftID, DeviceName, EmployeeSerial, EmployeeID, CreatedAt) " &
                                            "VALUES (@T_ID, @TransactionID, @Date, @PaymentMode, @SupplierID, @Amount, @Remarks, @ShiftID, @DeviceName, @EmployeeSerial, @EmployeeID, GETDATE())", cn, tr)
                    cmd.Parameters.AddWithValue("@T_ID", paymentId)
                    cmd.Parameters.AddWithValue("@TransactionID", transactionId)
                    cmd.Parameters.AddWithValue("@Date", dtpDate.Value)
                    cmd.Parameters.AddWithValue("@PaymentMode", cmbPaymentMode.Text)
                    ' The Payment row stores the numeric txtSup_ID, while the ledger row's PartyID
                    ' below takes the text of txtSupplierID.
                    cmd.Parameters.AddWithValue("@SupplierID", CInt(Val(txtSup_ID.Text)))
                    cmd.Parameters.AddWithValue("@Amount", amount)
                    cmd.Parameters.AddWithValue("@Remarks", txtRemarks.Text.Trim())
                    cmd.Parameters.AddWithValue("@ShiftID", If(shiftId.HasValue, CType(shiftId.Value, Object), DBNull.Value))
                    cmd.Parameters.AddWithValue("@DeviceName", PosShiftHelper.GetCurrentTerminalName())
                    cmd.Parameters.AddWithValue("@EmployeeSerial", PosShiftHelper.GetUserDisplayName(cs, userId))
                    cmd.Parameters.AddWithValue("@EmployeeID", PosShiftHelper.GetUserEmployeeId(cs, userId))
                    cmd.ExecuteNonQuery()
                End Using
                ' Credit is fixed at 0, so each voucher adds exactly one debit of the rounded
                ' amount, linked to the payment by LedgerNo.
                Using cmd As New SqlCommand("INSERT INTO dbo.SupplierLedgerBook ([Date], [Name], LedgerNo, Label, Debit, Credit, PartyID) VALUES (@Date, @Name, @LedgerNo, @Label, @Debit, 0, @PartyID)", cn, tr)
                    cmd.Parameters.AddWithValue("@Date", dtpDate.Value)
                    cmd.Parameters.AddWithValue("@Name", txtSupplierName.Text.Trim())
                    cmd.Parameters.AddWithValue("@LedgerNo", transactionId)
                    cmd.Parameters.AddWithValue("@Label", PaymentLedgerLabel)
                    cmd.Parameters.AddWithValue("@Debit", amount)
                    cmd.Parameters.AddWithValue("@PartyID", txtSupplierID.Text.Trim())
                    cmd.ExecuteNonQuery()
                End Using
                ' Both inserts commit together. An exception before this line disposes the
                ' transaction without commit, which rolls back both rows.
                tr.Commit()
            End Using
        End Using
        ' Logging and queuing run after the commit and outside the transaction.
        ModFunc.LogFunc(userId, "added supplier payment '" & transactionId & "'")
        BranchOperationalSyncHelper.TryQueueBranchDocument(cs, BranchOperationalSyncHelper.BranchDocumentKind.SupplierPayment, paymentId)
        Return paymentId
    End Function

    Private Sub frmPayment_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Reset runs only when no supplier is set yet, so supplier fields filled in before the
        ' form loads are kept.
        If txtSup_ID.Text.Trim() = "" Then Reset()
    End Sub

    Private Sub btnSelectSupplier_Click(sender As Object, e As EventArgs) Handles btnSelectSupplier.Click
        Using supplierList As New frmSupplierRecord()
            supplierList.lblSet.Text = "Payment"
            supplierList.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            ' A return of 0 means validation failed and its message was already shown. A database
            ' error goes to the Catch below, and the entries stay on screen.
            If SavePayment() <= 0 Then Exit Sub
            MessageBox.Show("تم حفظ سند الدفع.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Reset()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Reset()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
