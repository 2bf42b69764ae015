' Moves foreign currency into Egyptian pounds and turns currency cash movements into journal
' lines. ExchangeCurrencyToEgp runs in one transaction: it records a pound finance movement and
' raises the receiving account's balance. It then posts an EXCHANGE currency movement tied to that
' finance movement and stamps it with the pounds received. BuildCurrencyCashJournal later reads
' such rows back, EXCHANGE ones included, and makes signed lines that sum to zero, with FX gain or
' loss lines for the gap between the pound value and the cost. EnsureCurrencyAccountingSchema must
' run before either method, because both use the RefEgpAmount column it adds.
Imports System.Data.SqlClient

Public Module CurrencyAccountingHelper

    ''' <summary>
    ''' Holds the outcome of one exchange. GainEgp is derived rather than stored, so receiving 500
    ''' against a cost of 480 gives 20, and a negative value means a loss.
    ''' </summary>
    Public Class CurrencyExchangeResult
        Public Property MovementID As Long
        Public Property CostEgp As Decimal
        Public Property ReceivedEgp As Decimal
        Public ReadOnly Property GainEgp As Decimal
            Get
                Return ReceivedEgp - CostEgp
            End Get
        End Property
    End Class

    Public Const CurrencyMovementExchange As String = "EXCHANGE"
    Public Const CurrencyFinanceTypeKey As String = "CURRENCY"
    Public Const CurrencyExchangeReason As String = "تصريف عملة"

    ''' <summary>
    ''' Ensures the base currency schema first, then adds RefEgpAmount only when COL_LENGTH finds it
    ''' missing, so repeat calls change nothing. It returns True whenever it finishes; SQL failures
    ''' surface as exceptions instead.
    ''' </summary>
    Public Function EnsureCurrencyAccountingSchema(ByVal connectionString As String) As Boolean
        CurrencyCashHelper.EnsureCurrencyCashSchema(connectionString)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("IF COL_LENGTH('dbo.CurrencyCashMovement', 'RefEgpAmount') IS NULL ALTER TABLE dbo.CurrencyCashMovement ADD RefEgpAmount decimal(18,4) NULL;", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    Public Function ExchangeCurrencyToEgp(ByVal connectionString As String, ByVal fromAccountId As Integer, ByVal foreignAmount As Decimal, ByVal receivedEgp As Decimal, ByVal toEgpAccountId As Integer, ByVal notes As String, ByVal userId As String) As CurrencyExchangeResult
        ' Rounds to 2 places with midpoints away from zero, so 12.345 becomes 12.35. The checks
        ' below run before any connection opens, so bad input never starts a transaction.
        receivedEgp = Math.Round(receivedEgp, 2, MidpointRounding.AwayFromZero)
        If foreignAmount <= 0 Then Throw New InvalidOperationException("اكتب المبلغ بالعملة.")
        If receivedEgp <= 0 Then Throw New InvalidOperationException("اكتب الجنيه اللي اتستلم.")

        Dim externalBranch As Boolean = BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString)
        Dim currencyCode As String
        Dim currencyName As String
        Dim ownerWarehouseId As Integer
        Dim targetType As Integer
        Dim targetCode As String
        Dim targetName As String
        Dim request As FinanceMovementSaveRequest
        Dim financeMovementId As Integer
        Dim costEgp As Decimal

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx As SqlTransaction = con.BeginTransaction()
                ' UPDLOCK with HOLDLOCK keeps the currency account row locked until commit or
                ' rollback. Only rows with AccountType 4 qualify, so any other ID fails as not
                ' found.
                Using cmd As New SqlCommand("SELECT CurrencyCode, AccountName, ISNULL(OwnerWarehouseID, 0) FROM dbo.FinanceAccount WITH (UPDLOCK, HOLDLOCK) WHERE AccountID = @A AND AccountType = 4", con, tx)
                    cmd.Parameters.AddWithValue("@A", fromAccountId)
                    Using rd As SqlDataReader = cmd.ExecuteReader()
                        If Not rd.Read() Then Throw New InvalidOperationException("خزنة العملة مش موجودة.")
                        currencyCode = rd.GetString(0)
                        currencyName = rd.GetString(1)
                        ownerWarehouseId = rd.GetInt32(2)
                    End Using
                End Using

                ' Outside an external branch database, a currency account owned by a warehouse is
                ' refused.
                If Not externalBranch AndAlso ownerWarehouseId > 0 Then Throw New InvalidOperationException("«" & currencyName & "» تبع فرع، وفلوسها بتتحرك من الفرع نفسه.")

                Using cmd As New SqlCommand("SELECT AccountType, ISNULL(AccountCode, N''), AccountName FROM dbo.FinanceAccount WITH (UPDLOCK, HOLDLOCK)" & vbLf & "WHERE AccountID = @A AND ISNULL(IsActive, 1) = 1", con, tx)
                    cmd.Parameters.AddWithValue("@A", toEgpAccountId)
                    Using rd As SqlDataReader = cmd.ExecuteReader()
                        If Not rd.Read() Then Throw New InvalidOperationException("اختار الخزنة أو البنك اللي هيستلم الجنيه.")
                        targetType = rd.GetInt32(0)
                        targetCode = rd.GetString(1)
                        targetName = rd.GetString(2)
                    End Using
                End Using
                ' Only account types 0 and 2 can receive the pounds; an inactive or unknown ID has
                ' already failed the lookup.
                If targetType <> 0 AndAlso targetType <> 2 Then Throw New InvalidOperationException("الجنيه يدخل خزنة أو بنك بس.")

                ' Notes carry the implied rate: 100 units for 4800.51 pounds gives "100 <code> @
                ' 48.0051" followed by the user's notes.
                request = New FinanceMovementSaveRequest() With {
                    .MovementDate = DateTime.Now,
                    .OperationName = "توريد",
                    .FromTypeKey = CurrencyFinanceTypeKey,
                    .FromEntityId = fromAccountId,
                    .FromEntityCode = currencyCode,
                    .FromEntityName = currencyName,
                    .ToTypeKey = FinanceMovementHelper.GetFinanceMovementTypeKeyByAccountType(targetType),
                    .ToEntityId = toEgpAccountId,
                    .ToEntityCode = targetCode,
                    .ToEntityName = targetName,
                    .Reason = CurrencyExchangeReason,
                    .Amount = receivedEgp,
                    .Notes = (foreignAmount.ToString("0.##") & " " & currencyCode & " @ " & (receivedEgp / foreignAmount).ToString("0.####") & " " & notes).Trim(),
                    .UserId = If(userId, "")
                }

                ' The returned ID links the currency movement below to this pound movement. Any
                ' exception from here to the commit disposes the transaction uncommitted, which
                ' rolls everything back.
                financeMovementId = FinanceMovementHelper.InsertFinanceMovementRecord(connectionString, con, tx, request, Nothing, Nothing, Nothing)

                ' Credits the received pounds straight to the target account's running balance
                ' inside the same transaction; a NULL balance counts as 0.
                Using cmd As New SqlCommand("UPDATE dbo.FinanceAccount SET CurrentBalance = ISNULL(CurrentBalance, 0) + @E WHERE AccountID = @A", con, tx)
                    cmd.Parameters.AddWithValue("@E", receivedEgp)
                    cmd.Parameters.AddWithValue("@A", toEgpAccountId)
                    cmd.ExecuteNonQuery()
                End Using

                ' Posts the foreign-currency side as an EXCHANGE movement sourced from the finance
                ' movement above. costEgp is returned exactly as it stands after this call.
                Dim movementID As Long = CurrencyCashHelper.PostCurrencyCashMovement(con, tx, CurrencyMovementExchange, currencyCode, fromAccountId, 0, foreignAmount, 0D, "FINANCE_MOVEMENT", financeMovementId, Nothing, "تصريف لـ " & targetName & If(String.IsNullOrWhiteSpace(notes), "", " - " & notes.Trim()), costEgp, -1D, 0L)
                ' RefEgpAmount is what the EXCHANGE journal case requires; without it that case
                ' throws.
                Using cmd As New SqlCommand("UPDATE dbo.CurrencyCashMovement SET RefEgpAmount = @E WHERE ID = @ID", con, tx)
                    cmd.Parameters.AddWithValue("@E", receivedEgp)
                    cmd.Parameters.AddWithValue("@ID", movementID)
                    cmd.ExecuteNonQuery()
                End Using

                tx.Commit()
                Return New CurrencyExchangeResult With {.MovementID = movementID, .CostEgp = costEgp, .ReceivedEgp = receivedEgp}
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Resolves the FX gain system account by code through the shared SystemAccount helper;
    ''' FxLossAccount does the same for losses with its own code and number.
    ''' </summary>
    Friend Function FxGainAccount(ByVal cmd As SqlCommand) As Integer
        Return AccountingOperationalPostingHelper.SystemAccount(cmd, "FX-GAIN", "أرباح فروق عملة", 4)
    End Function

    Friend Function FxLossAccount(ByVal cmd As SqlCommand) As Integer
        Return AccountingOperationalPostingHelper.SystemAccount(cmd, "FX-LOSS", "خسائر فروق عملة", 5)
    End Function

    ''' <summary>
    ''' Appends the journal lines for one currency movement row to lines, plus every table it reads
    ''' to snapshots. Each line amount is signed, as the REVERSAL case shows when it reads lines
    ''' back as Credit minus Debit.
    ''' </summary>
    Friend Sub BuildCurrencyCashJournal(ByVal cmd As SqlCommand, ByVal r As DataRow, ByVal lines As List(Of AccountingJournalLine), ByVal snapshots As List(Of DataTable))
        ' Trimming and upper-casing the type means " exchange " still matches the EXCHANGE case.
        Dim type As String = Convert.ToString(r("MovementType")).Trim().ToUpperInvariant()
        Dim currency As String = Convert.ToString(r("CurrencyCode"))
        Dim amount As Decimal = AccountingAutomationHelper.RequiredNumber(r, "EgpAmount")
        ' A NULL account ID becomes 0, and the checks below treat 0 as a missing side.
        Dim fromAccount As Integer = If(IsDBNull(r("FromAccountID")), 0, CInt(r("FromAccountID")))
        Dim toAccount As Integer = If(IsDBNull(r("ToAccountID")), 0, CInt(r("ToAccountID")))
        ' Nothing when the column is absent from the row's table or holds NULL; the cases that
        ' need it test HasValue.
        Dim refEgp As Decimal? = If(r.Table.Columns.Contains("RefEgpAmount") AndAlso Not IsDBNull(r("RefEgpAmount")), CDec(r("RefEgpAmount")), CType(Nothing, Decimal?))
        Dim label As String = Convert.ToString(r("ForeignAmount")) & " " & currency
        Dim requireValue As Action(Of Boolean, String) = Sub(ok, message)
                                                             If Not ok Then Throw New ApplicationException(message)
                                                         End Sub
        Dim egpCash As Func(Of Integer, Integer) = Function(id) AccountingAutomationHelper.AutoFinance(cmd, id)

        Select Case type
            ' SALE rows add no lines.
            Case "SALE"
            Case "OPENING"
                requireValue(toAccount > 0, "رصيد افتتاحي بلا خزنة.")
                AccountingAutomationHelper.AutoLine(lines, egpCash(toAccount), amount, "رصيد افتتاحي " & label)
                AccountingAutomationHelper.AutoLine(lines, AccountingOperationalPostingHelper.SystemAccount(cmd, "FX-OPENING", "أرصدة عملات أجنبية افتتاحية", 3), -amount, "رصيد افتتاحي " & label)

            Case "TRANSFER", "SHIFT"
                requireValue(fromAccount > 0 AndAlso toAccount > 0, "تحويل عملة ناقص طرف.")
                AccountingAutomationHelper.AutoLine(lines, egpCash(toAccount), amount, "تحويل " & label)
                AccountingAutomationHelper.AutoLine(lines, egpCash(fromAccount), -amount, "تحويل " & label)

            Case "CHANGE"
                requireValue(toAccount > 0 AndAlso Not IsDBNull(r("ShiftID")), "باقي بالجنيه بلا درج أو وردية.")
                ' Each case uses its own parameter name on the shared command, so one case's
                ' parameter does not clash with another's.
                cmd.Parameters.AddWithValue("@fxshift", CInt(r("ShiftID")))
                Dim shift As DataTable = AccountingAutomationHelper.AutoRead(cmd, "SELECT CashPointID FROM dbo.PosShift WHERE ShiftID=@fxshift")
                snapshots.Add(shift)
                requireValue(shift.Rows.Count = 1 AndAlso Not IsDBNull(shift.Rows(0)(0)), "وردية الباقي بالجنيه مالهاش درج.")
                AccountingAutomationHelper.AutoLine(lines, egpCash(toAccount), amount, "عملة مقابل باقي بالجنيه " & label)
                AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoFinance(cmd, CInt(shift.Rows(0)(0))), -amount, "باقي بالجنيه لفاتورة عملة")

            Case "SHIFT_DIFF"
                Dim holding As Integer = AccountingOperationalPostingHelper.CashDifferenceHoldingAccount(cmd)
                If fromAccount > 0 Then
                    AccountingAutomationHelper.AutoLine(lines, holding, amount, "عجز عدّ درج " & currency)
                    AccountingAutomationHelper.AutoLine(lines, egpCash(fromAccount), -amount, "عجز عدّ درج " & currency)
                Else
                    AccountingAutomationHelper.AutoLine(lines, egpCash(toAccount), amount, "زيادة عدّ درج " & currency)
                    AccountingAutomationHelper.AutoLine(lines, holding, -amount, "زيادة عدّ درج " & currency)
                End If

            ' Posts only the gap between the pound reference and EgpAmount. For reference 500 and
            ' amount 480, RETURN puts +20 on the from-account and -20 on FX gain. RETURN_CANCEL
            ' uses the to-account and flips the sign, giving -20 cash and +20 on FX loss.
            Case "RETURN", "RETURN_CANCEL"
                requireValue(refEgp.HasValue, "مرتجع عملة بلا قيمة بالجنيه.")
                Dim reversed As Boolean = type = "RETURN_CANCEL"
                Dim cashAccount As Integer = egpCash(If(reversed, toAccount, fromAccount))
                Dim diff As Decimal = (refEgp.Value - amount) * (If(reversed, -1D, 1D))
                If diff <> 0 Then
                    AccountingAutomationHelper.AutoLine(lines, cashAccount, diff, "فرق عملة " & If(reversed, "إلغاء ", "") & "مرتجع " & label)
                    AccountingAutomationHelper.AutoLine(lines, If(diff > 0, FxGainAccount(cmd), FxLossAccount(cmd)), -diff, "فرق عملة مرتجع " & label)
                End If

            Case CurrencyMovementExchange
                requireValue(fromAccount > 0 AndAlso refEgp.HasValue, "تصريف عملة ناقص.")
                cmd.Parameters.AddWithValue("@fxmove", If(IsDBNull(r("SourceID")), 0, CInt(r("SourceID"))))
                ' Finds the pound movement that ExchangeCurrencyToEgp recorded, matched by
                ' SourceID and the CURRENCY from-type.
                Dim movement As DataTable = AccountingAutomationHelper.AutoRead(cmd, "SELECT ToEntityID, Amount FROM dbo.FinanceMovement WHERE MovementID=@fxmove AND FromTypeKey=N'CURRENCY'")
                snapshots.Add(movement)
                requireValue(movement.Rows.Count = 1, "حركة الجنيه بتاعة التصريف مش موجودة.")
                Dim received As Decimal = CDec(movement.Rows(0)("Amount"))
                ' The received pounds go to the account that took them in, the cost comes off the
                ' currency account, and the difference closes the entry. For received 4800 and
                ' cost 4700, diff is 100 and FX gain gets -100, so the three lines sum to zero.
                AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoFinance(cmd, CInt(movement.Rows(0)("ToEntityID"))), received, "تصريف " & label)
                AccountingAutomationHelper.AutoLine(lines, egpCash(fromAccount), -amount, "تصريف " & label & " بالتكلفة")
                Dim diff As Decimal = received - amount
                If diff <> 0 Then AccountingAutomationHelper.AutoLine(lines, If(diff > 0, FxGainAccount(cmd), FxLossAccount(cmd)), -diff, "فرق تصريف " & label)

            Case "PAYOUT"
                requireValue(fromAccount > 0 AndAlso refEgp.HasValue, "صرف عملة ناقص.")
                cmd.Parameters.AddWithValue("@fxpay", If(IsDBNull(r("SourceID")), 0, CInt(r("SourceID"))))
                Dim movement As DataTable = AccountingAutomationHelper.AutoRead(cmd, "SELECT * FROM dbo.FinanceMovement WHERE MovementID=@fxpay AND FromTypeKey=N'CURRENCY'")
                snapshots.Add(movement)
                requireValue(movement.Rows.Count = 1, "حركة الصرف بالجنيه مش موجودة.")
                ' The debit side comes from the finance movement's "To" side at the pound
                ' reference value, while the currency account is relieved at cost; any gap goes to
                ' FX gain or loss.
                AccountingAutomationHelper.AutoLine(lines, AccountingOperationalPostingHelper.MovementSide(cmd, movement.Rows(0), "To"), refEgp.Value, Convert.ToString(movement.Rows(0)("Reason")) & " — " & label)
                AccountingAutomationHelper.AutoLine(lines, egpCash(fromAccount), -amount, "صرف " & label & " بالتكلفة")
                Dim diff As Decimal = refEgp.Value - amount
                If diff <> 0 Then AccountingAutomationHelper.AutoLine(lines, If(diff > 0, FxGainAccount(cmd), FxLossAccount(cmd)), -diff, "فرق صرف " & label)

            Case "COUNT_DIFF"
                ' A set from-account marks a count shortage; otherwise the row is treated as a
                ' surplus into the to-account.
                If fromAccount > 0 Then
                    AccountingAutomationHelper.AutoLine(lines, AccountingOperationalPostingHelper.SystemAccount(cmd, "CASH-SHORTAGE", "عجز نقدية معتمد", 5), amount, "عجز جرد " & label)
                    AccountingAutomationHelper.AutoLine(lines, egpCash(fromAccount), -amount, "عجز جرد " & label)
                Else
                    AccountingAutomationHelper.AutoLine(lines, egpCash(toAccount), amount, "زيادة جرد " & label)
                    AccountingAutomationHelper.AutoLine(lines, AccountingOperationalPostingHelper.SystemAccount(cmd, "CASH-SURPLUS", "زيادة نقدية معتمدة", 4), -amount, "زيادة جرد " & label)
                End If

            Case "REVERSAL"
                ' Rebuilds the original movement's lines in a separate list and posts each one
                ' with its sign flipped. A reversal of a reversal recurses again, and the
                ' original's reads are added to the same snapshots.
                requireValue(r.Table.Columns.Contains("ReversalOfID") AndAlso Not IsDBNull(r("ReversalOfID")), "حركة إلغاء من غير الحركة الأصلية.")
                cmd.Parameters.AddWithValue("@fxorig", Convert.ToInt64(r("ReversalOfID")))
                Dim original As DataTable = AccountingAutomationHelper.AutoRead(cmd, "SELECT * FROM dbo.CurrencyCashMovement WHERE ID=@fxorig")
                snapshots.Add(original)
                requireValue(original.Rows.Count = 1, "الحركة الأصلية مش موجودة.")
                Dim [sub] As New List(Of AccountingJournalLine)()
                BuildCurrencyCashJournal(cmd, original.Rows(0), [sub], snapshots)
                For Each l In [sub]
                    AccountingAutomationHelper.AutoLine(lines, l.AccountID, l.Credit - l.Debit, "إلغاء: " & l.Description)
                Next

            ' Unknown types stop posting rather than produce an incomplete entry.
            Case Else
                Throw New ApplicationException("حركة عملة نوعها مش معروف للترحيل: " & type)
        End Select
    End Sub

End Module
