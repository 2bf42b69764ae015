' Handles refunds for sales returns paid out in a foreign currency, from the invoice's currency or
' another currency held in the cashier drawer. The schema step adds the currency columns to
' SalesReturn, and the options loader builds the refund choices for an invoice and POS point.
' PostCurrencyRefund takes one chosen option, posts a RETURN cash movement from its drawer and
' stamps the currency, amount and rate on the return row. ReverseCurrencyRefund later finds those
' RETURN movements by source type and return ID and posts a matching RETURN_CANCEL for each, so
' posting and reversal must agree on these three constants.
Imports System.Data.SqlClient

''' <summary>
''' تكامل المرتجع بالعملة — رد فلوس المرتجع بعملة الفاتورة أو بعملات دروج الكاشير.
''' </summary>
Public Module CurrencyReturnHelper

    ''' <summary>
    ''' The reversal query compares against the literal N'RETURN' rather than this constant, so
    ''' changing the value here would stop reversals from finding posted refunds.
    ''' </summary>
    Public Const CurrencyMovementReturn As String = "RETURN"
    ''' <summary>
    ''' The duplicate-cancel check also matches the literal N'RETURN_CANCEL', so keep the two in
    ''' step.
    ''' </summary>
    Public Const CurrencyMovementReturnCancel As String = "RETURN_CANCEL"
    Public Const SalesReturnSourceType As String = "SALES_RETURN"

    ''' <summary>أعمدة المرتجع بالعملة (بتتضاف مرة واحدة).</summary>
    Public Function EnsureCurrencyReturnSchema(connectionString As String) As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Each ALTER runs only when COL_LENGTH finds the column missing, so repeated calls add
            ' nothing; the columns are nullable, so existing return rows stay valid.
            Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.SalesReturn', 'CurrencyCode') IS NULL ALTER TABLE dbo.SalesReturn ADD CurrencyCode nvarchar(3) NULL;
IF COL_LENGTH('dbo.SalesReturn', 'ForeignAmount') IS NULL ALTER TABLE dbo.SalesReturn ADD ForeignAmount decimal(18,4) NULL;
IF COL_LENGTH('dbo.SalesReturn', 'ExchangeRate') IS NULL ALTER TABLE dbo.SalesReturn ADD ExchangeRate decimal(18,6) NULL;", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Always True when it returns; a failed connection or statement surfaces as an exception
        ' instead.
        Return True
    End Function

    ''' <summary>خيارات رد الفلوس للمرتجع بالعملة: عملة الفاتورة الأصلية + عملات دروج الكاشير +
    ''' أسعار الرد. سعر الفاتورة لكل عملة = سعر عملة الفاتورة، أو أقصى سعر اتسدد للفاتورة بيها.
    ''' لو ReturnRateMode في CurrencySettings = 0 بيتاخد سعر الفاتورة، غير كده سعر اليوم (إلا لو صفر).</summary>
    Public Function LoadCurrencyRefundOptions(connectionString As String, invoiceId As Integer, posPointId As Integer, ByRef invoiceCurrency As String) As List(Of CurrencyRefundOption)
        ' Cleared first so that every early return hands the caller an empty currency, unless the
        ' invoice row has been read.
        invoiceCurrency = ""
        Dim list As New List(Of CurrencyRefundOption)
        If invoiceId <= 0 Then Return list

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' الـ DBs اللي مفعلتش مشروع العملة المتعدية مفيهاش الأعمدة دي: نرجع فاضي من غير ما نضرب.
            Using chk As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.InvoiceInfo','CurrencyCode') IS NULL OR COL_LENGTH('dbo.SalesReturn','CurrencyCode') IS NULL THEN 0 ELSE 1 END", cn)
                If CInt(chk.ExecuteScalar()) = 0 Then Return list
            End Using
            Dim invoiceRate As Decimal = 0D
            ' ISNULL turns a missing currency into "" and a missing rate into 0; if no invoice row
            ' matches, the currency stays "" and the check below returns an empty list.
            Using cmdI As New SqlCommand("SELECT ISNULL(CurrencyCode, N''), ISNULL(CurrencyRate, 0) FROM dbo.InvoiceInfo WHERE Inv_ID = @ID", cn)
                cmdI.Parameters.AddWithValue("@ID", invoiceId)
                Using r = cmdI.ExecuteReader()
                    If r.Read() Then
                        invoiceCurrency = r.GetString(0)
                        invoiceRate = r.GetDecimal(1)
                    End If
                End Using
            End Using
            If invoiceCurrency = "" OrElse posPointId <= 0 Then Return list

            ' Case-insensitive map from currency to invoice rate, seeded with the invoice's own
            ' rate so that payment rates never override it. Example: invoice USD at 50, payments
            ' in USD at 51 and EUR at 55 and 56 give USD 50 and EUR 56.
            Dim invoiceSettled As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
            invoiceSettled(invoiceCurrency) = invoiceRate
            Using cmdR As New SqlCommand("SELECT CurrencyCode, MAX(ExchangeRate) FROM dbo.Invoice_Payment
WHERE InvoiceID = @ID AND CurrencyCode IS NOT NULL AND ExchangeRate > 0 GROUP BY CurrencyCode", cn)
                cmdR.Parameters.AddWithValue("@ID", invoiceId)
                Using r = cmdR.ExecuteReader()
                    While r.Read()
                        If Not invoiceSettled.ContainsKey(r.GetString(0)) Then invoiceSettled(r.GetString(0)) = r.GetDecimal(1)
                    End While
                End Using
            End Using

            Dim useSaleRate As Boolean
            ' A missing settings row reads as 0.
            Using cmdM As New SqlCommand("SELECT ISNULL((SELECT ReturnRateMode FROM dbo.CurrencySettings WHERE ID = 1), 0)", cn)
                useSaleRate = Convert.ToInt32(cmdM.ExecuteScalar()) = CurrencyReturnRateMode.SaleRate
            End Using

            Dim allowStopped As Boolean
            ' If the column or the settings row is missing, the result is 0 and stopped currencies
            ' are left out.
            Using cmdS As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.CurrencySettings','RefundInStoppedCurrency') IS NULL THEN 0
ELSE ISNULL((SELECT CAST(RefundInStoppedCurrency AS int) FROM dbo.CurrencySettings WHERE ID = 1), 0) END", cn)
                allowStopped = Convert.ToInt32(cmdS.ExecuteScalar()) = 1
            End Using

            ' Only currencies with an active type-4 drawer account linked to this POS point
            ' appear, and a NULL IsActive counts as active. An inactive currency is allowed only
            ' when it is the invoice currency and the setting permits it. The invoice currency
            ' sorts first, then SortOrder. A currency with several matching drawers yields one
            ' option per drawer.
            Using cmd As New SqlCommand("
SELECT c.CurrencyCode, c.Symbol, c.Rate, c.RoundingStep, f.AccountID, f.AccountName, f.ForeignBalance
FROM dbo.Currency c
JOIN dbo.FinanceAccount f ON f.AccountType = 4 AND f.CurrencyCode = c.CurrencyCode AND f.LinkedPosPointID = @P AND ISNULL(f.IsActive, 1) = 1
WHERE c.IsActive = 1 OR (@AllowStopped = 1 AND c.CurrencyCode = @Inv)
ORDER BY CASE WHEN c.CurrencyCode = @Inv THEN 0 ELSE 1 END, c.SortOrder", cn)
                cmd.Parameters.AddWithValue("@P", posPointId)
                cmd.Parameters.AddWithValue("@Inv", invoiceCurrency)
                cmd.Parameters.AddWithValue("@AllowStopped", If(allowStopped, 1, 0))
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim code As String = r.GetString(0)
                        Dim opt As New CurrencyRefundOption With {
                            .CurrencyCode = code,
                            .Symbol = r.GetString(1),
                            .Rate = r.GetDecimal(2),
                            .RoundingStep = r.GetDecimal(3),
                            .DrawerAccountID = r.GetInt32(4),
                            .DrawerName = r.GetString(5),
                            .DrawerBalance = r.GetDecimal(6),
                            .RateSource = "سعر النهارده"}
                        ' Invoice rate replaces today's rate when ReturnRateMode is 0
                        ' (useSaleRate) or today's rate is zero, and only if a settled rate above
                        ' zero exists for this currency. Otherwise today's rate stays.
                        If (useSaleRate OrElse opt.Rate <= 0D) AndAlso invoiceSettled.ContainsKey(code) AndAlso invoiceSettled(code) > 0D Then
                            opt.Rate = invoiceSettled(code)
                            opt.RateSource = "سعر الفاتورة"
                        End If
                        ' Example: today's rate is 0 and the invoice settled at 48.5, so the
                        ' option carries 48.5 with the invoice-rate label; with no settled rate it
                        ' keeps 0, and RefundFor then returns 0.
                        list.Add(opt)
                    End While
                End Using
            End Using
        End Using
        Return list
    End Function

    ''' <summary>
    ''' ترحيل الصادر للمرتجع بالعملة الأجنبية — حركة RETURN بالمبلغ الأجنبي من درج الكاشير
    ''' + تسجيل العملة في سطر المرتجع. RefEgp = إجمالي المرتجع المسجل.
    ''' </summary>
    Public Sub PostCurrencyRefund(cn As SqlConnection, tr As SqlTransaction, returnId As Integer,
                                  refund As CurrencyRefundOption, foreignAmount As Decimal,
                                  shiftId As Integer?, returnNo As String)
        ' Rejects a zero or negative amount before anything is written in the transaction.
        If foreignAmount <= 0D Then Throw New InvalidOperationException("مبلغ الرد بالعملة لازم يكون أكبر من صفر.")
        Dim placeholder As Decimal
        ' Passes the drawer in the first account slot and 0 in the second, with 0 as the EGP
        ' amount. The reversal later passes the stored FromAccountID in that second slot and the
        ' stored EGP amount.
        Dim movementId As Long = PostCurrencyCashMovement(cn, tr, CurrencyMovementReturn, refund.CurrencyCode, refund.DrawerAccountID,
                                                          0, foreignAmount, 0D, SalesReturnSourceType, returnId, shiftId,
                                                          "مرتجع " & returnNo, placeholder, -1D, 0L)
        ' RefEgp = إجمالي المرتجع المسجل (GrandTotal)، مش المبلغ اللي قبضه العميل.
        Using uc As New SqlCommand("UPDATE dbo.CurrencyCashMovement SET RefEgpAmount = (SELECT CAST(GrandTotal AS decimal(18,4)) FROM dbo.SalesReturn WHERE SR_ID = @R) WHERE ID = @ID", cn, tr)
            uc.Parameters.AddWithValue("@R", returnId)
            uc.Parameters.AddWithValue("@ID", movementId)
            uc.ExecuteNonQuery()
        End Using
        ' Runs on the same transaction as the movement, so both commit or roll back together with
        ' the caller's transaction.
        Using cmd As New SqlCommand("UPDATE dbo.SalesReturn SET CurrencyCode = @C, ForeignAmount = @F, ExchangeRate = @R WHERE SR_ID = @ID", cn, tr)
            cmd.Parameters.AddWithValue("@C", refund.CurrencyCode)
            cmd.Parameters.AddWithValue("@F", foreignAmount)
            ' The parameter is typed explicitly as decimal(18,6) to match the ExchangeRate column
            ' added by the schema step; the rate is whichever one the option carries, invoice or
            ' today's.
            cmd.Parameters.Add("@R", SqlDbType.Decimal).Value = refund.Rate
            cmd.Parameters("@R").Precision = 18
            cmd.Parameters("@R").Scale = 6
            cmd.Parameters.AddWithValue("@ID", returnId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>تسرّيد ترحيل المرتجع بالعملة (عند إلغاء فاتورة المرتجع). بيرجع False لو مفيش
    ''' ترحيل. لو فيه أكتر من ترحيل RETURN (جزئي) كلهم بيتسرّدوا.</summary>
    Public Function ReverseCurrencyRefund(cn As SqlConnection, tr As SqlTransaction, returnId As Integer) As Boolean
        ' Returns False when the movement table does not exist, as on databases that have never
        ' posted currency movements.
        Using chk As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.CurrencyCashMovement', N'U') IS NULL THEN 0 ELSE 1 END", cn, tr)
            If CInt(chk.ExecuteScalar()) = 0 Then Return False
        End Using
        Dim movements As New List(Of Tuple(Of String, Integer, Decimal, Decimal, Object))
        ' UPDLOCK and HOLDLOCK keep these rows and their range locked until the transaction ends.
        ' A second reversal of the same return waits here, then sees the cancel rows written by
        ' the first.
        Using cmd As New SqlCommand("SELECT CurrencyCode, FromAccountID, ForeignAmount, EgpAmount, RefEgpAmount FROM dbo.CurrencyCashMovement WITH (UPDLOCK, HOLDLOCK)
WHERE SourceType = @T AND SourceID = @ID AND MovementType = N'RETURN'", cn, tr)
            cmd.Parameters.AddWithValue("@T", SalesReturnSourceType)
            cmd.Parameters.AddWithValue("@ID", returnId)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    movements.Add(Tuple.Create(r.GetString(0), r.GetInt32(1), r.GetDecimal(2), r.GetDecimal(3), r.GetValue(4)))
                End While
            End Using
        End Using
        ' Nothing was posted for this return, so there is nothing to reverse.
        If movements.Count = 0 Then Return False
        Using chk As New SqlCommand("SELECT COUNT(*) FROM dbo.CurrencyCashMovement WHERE SourceType = @T AND SourceID = @ID AND MovementType = N'RETURN_CANCEL'", cn, tr)
            chk.Parameters.AddWithValue("@T", SalesReturnSourceType)
            chk.Parameters.AddWithValue("@ID", returnId)
            ' Any existing cancel means the reversal already happened; it returns True without
            ' posting again, so repeated cancellation cannot double the refund.
            If CInt(chk.ExecuteScalar()) > 0 Then Return True
        End Using
        ' Posts one cancel per RETURN row with the same currency and amounts, and no shift.
        For Each m In movements
            Dim placeholder As Decimal
            Dim cancelId As Long = PostCurrencyCashMovement(cn, tr, CurrencyMovementReturnCancel, m.Item1, 0, m.Item2, m.Item3, m.Item4,
                                                            SalesReturnSourceType, returnId, Nothing, "إلغاء مرتجع", placeholder, -1D, 0L)
            Using cmdR As New SqlCommand("UPDATE dbo.CurrencyCashMovement SET RefEgpAmount = @Ref WHERE ID = @ID", cn, tr)
                ' Copies the original reference amount, which GetValue may return as DBNull.
                cmdR.Parameters.AddWithValue("@Ref", m.Item5)
                cmdR.Parameters.AddWithValue("@ID", cancelId)
                cmdR.ExecuteNonQuery()
            End Using
        Next
        Return True
    End Function

    ''' <summary>
    ''' One refund choice: a currency paired with a specific drawer account, its balance, and the
    ''' rate to use along with its source label.
    ''' </summary>
    Public Class CurrencyRefundOption
        Public Property CurrencyCode As String = ""
        Public Property Symbol As String = ""
        Public Property Rate As Decimal
        ''' <summary>
        ''' Defaults to a step of 0.01 when not set from the currency row.
        ''' </summary>
        Public Property RoundingStep As Decimal = 0.01D
        Public Property DrawerAccountID As Integer
        Public Property DrawerName As String = ""
        Public Property DrawerBalance As Decimal
        Public Property RateSource As String = ""

        ''' <summary>
        ''' Converts an EGP amount into this currency by dividing by Rate and snapping the result to
        ''' RoundingStep with RoundToStep. For example, 1000 at 48.5 gives about 20.6186 before
        ''' rounding. A rate or amount of zero or less returns 0 instead of dividing.
        ''' </summary>
        Public Function RefundFor(amountEgp As Decimal) As Decimal
            If Rate <= 0D OrElse amountEgp <= 0D Then Return 0D
            Return RoundToStep(amountEgp / Rate, RoundingStep)
        End Function
    End Class

End Module
