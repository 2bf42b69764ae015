' Posts cash transfers, taken from either a finance movement or a closed POS shift, as balanced
' journal entries and maps finance accounts to ledger accounts. SaveAccountingFinanceMap creates
' the one-to-one link that ResolveTransferAccount later requires for both sides of a transfer.
' PostAccountingTransfer runs in one serializable transaction: it checks the cutover date, loads
' and hashes a snapshot of the source row, returns an existing journal if the source was already
' posted unchanged, then validates the source, builds the lines, and records the journal with its
' source hash. One SqlCommand is reused throughout, so parameters accumulate and CommandText is
' replaced before each step.
Imports System.Data.SqlClient

Module AccountingTransferHelper
    Public Sub EnsureAccountingTransferSchema(cs As String)
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' The primary key on FinanceAccountID and the unique AccountID make the mapping
            ' one-to-one in both directions.
            Using cmd As New SqlCommand("IF OBJECT_ID('dbo.AccountingFinanceMap','U') IS NULL CREATE TABLE dbo.AccountingFinanceMap(FinanceAccountID int NOT NULL PRIMARY KEY,AccountID int NOT NULL UNIQUE REFERENCES dbo.AccountingAccount(AccountID));", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Links a finance account to a ledger account once. Calling it again with the same pair does
    ''' nothing, and a different pair is refused.
    ''' </summary>
    Public Sub SaveAccountingFinanceMap(cs As String, financeId As Integer, accountId As Integer)
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.AccountingAccount WITH(UPDLOCK,HOLDLOCK) WHERE AccountID=@account AND Category=1 AND IsGroup=0 AND IsActive=1", cn, tx)
                    ' Both parameters are added once and reused as CommandText changes. An unused
                    ' parameter on a statement is ignored.
                    cmd.Parameters.AddWithValue("@account", accountId) : cmd.Parameters.AddWithValue("@finance", financeId)
                    If CInt(cmd.ExecuteScalar()) <> 1 Then Throw New ApplicationException("اختر حساب أصول فرعيًا نشطًا.")
                    cmd.CommandText = "IF OBJECT_ID('dbo.AccountingSalesMap','U') IS NOT NULL SELECT COUNT(*) FROM dbo.AccountingSalesMap WHERE AccountID=@account ELSE SELECT 0"
                    If CInt(cmd.ExecuteScalar()) <> 0 Then Throw New ApplicationException("الحساب مخصص لربط المبيعات أو العملاء أو المخزون؛ اختر حسابًا ماليًا مستقلًا.")
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.FinanceAccount WHERE AccountID=@finance AND IsActive=1"
                    If CInt(cmd.ExecuteScalar()) <> 1 Then Throw New ApplicationException("الحساب المالي غير نشط أو غير موجود.")
                    cmd.CommandText = "SELECT AccountID FROM dbo.AccountingFinanceMap WITH(UPDLOCK,HOLDLOCK) WHERE FinanceAccountID=@finance"
                    Dim existing = cmd.ExecuteScalar()
                    If existing IsNot Nothing Then
                        ' Returning here disposes the transaction without commit, which only
                        ' releases locks, since nothing was written.
                        If CInt(existing) = accountId Then Return
                        Throw New ApplicationException("الربط موجود بالفعل؛ تغييره يحتاج مراجعة القيود السابقة.")
                    End If
                    cmd.CommandText = "INSERT dbo.AccountingFinanceMap(FinanceAccountID,AccountID) VALUES(@finance,@account)" : cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the journal ID for the source. Repeat calls for an unchanged source return the first
    ''' journal instead of posting again.
    ''' </summary>
    Public Function PostAccountingTransfer(cs As String, movementId As Integer, userName As String, Optional isShift As Boolean = False) As Integer
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Dim cutover As Object
                ' The HOLDLOCK on the plan row keeps the start date fixed until this posting
                ' commits.
                Using cmd = New SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW; SELECT StartDate FROM dbo.AccountingCutover WITH(HOLDLOCK) WHERE ID=1", cn, tx)
                    cutover = cmd.ExecuteScalar()
                    If cutover Is Nothing Then Throw New ApplicationException("حدد تاريخ بداية المحاسبة أولًا.")

                    cmd.Parameters.AddWithValue("@id", movementId) : cmd.Parameters.AddWithValue("@kind", If(isShift, "SHIFT", "MOVEMENT"))
                    cmd.CommandText = "IF OBJECT_ID('dbo.AccountingAutoPosting','U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.AccountingAutoPosting WITH(UPDLOCK,HOLDLOCK) WHERE SourceKind=@kind AND SourceID=@id"
                    ' Sources registered with the automated posting table are refused here so they
                    ' are not posted twice.
                    If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("الحركة يعالجها الترحيل المحاسبي الجديد؛ لن تتكرر بالمحرك السابق.")
                    cmd.CommandText = "SELECT fm.*,CONVERT(nvarchar(max),(SELECT fm.* FOR XML PATH('Source'),TYPE)) AS SourceSnapshot FROM dbo.FinanceMovement fm WITH(HOLDLOCK) WHERE MovementID=@id"
                    ' The shift query renames its columns to the movement names (MovementDate,
                    ' Amount, From/To EntityID and TypeKey), so all later steps read both kinds
                    ' alike. An AccountType outside 0–3 gives a NULL ToTypeKey, which
                    ' ResolveTransferAccount rejects.
                    If isShift Then cmd.CommandText = "SELECT ps.*,ps.ClosedAt AS MovementDate,ps.TransferAmount AS Amount,ps.CashPointID AS FromEntityID,ps.DestinationAccountID AS ToEntityID,'POS_POINT' AS FromTypeKey,CASE f.AccountType WHEN 0 THEN 'SAFE' WHEN 1 THEN 'POS_POINT' WHEN 2 THEN 'BANK' WHEN 3 THEN 'EWALLET' END AS ToTypeKey,CONVERT(nvarchar(max),(SELECT ps.* FOR XML PATH('Source'),TYPE)) AS SourceSnapshot FROM dbo.PosShift ps WITH(HOLDLOCK) LEFT JOIN dbo.FinanceAccount f ON f.AccountID=ps.DestinationAccountID WHERE ps.ShiftID=@id"
                    Dim table As New DataTable
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(table)
                    End Using
                    If table.Rows.Count <> 1 Then Throw New ApplicationException("الحركة غير موجودة.")
                    Dim row = table.Rows(0)
                    ' Removes the ByEmployeeID element and every element whose name starts with
                    ' Trk before hashing. For example, a changed TrkSomething value leaves the
                    ' hash the same, while a changed Amount changes it.
                    Dim sourceForHash = Text.RegularExpressions.Regex.Replace(CStr(row("SourceSnapshot")), "<(ByEmployeeID|Trk\w+)>[^<]*</\1>", "")
                    Dim hash As String
                    Using sha = System.Security.Cryptography.SHA256.Create()
                        hash = BitConverter.ToString(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(sourceForHash))).Replace("-", "")
                    End Using

                    ' This check runs before the date and status checks, so a source that was
                    ' already posted returns its journal even if it would now fail them.
                    cmd.CommandText = "SELECT SourceHash,JournalID FROM dbo.AccountingSourcePosting WITH(UPDLOCK,HOLDLOCK) WHERE SourceKind=@kind AND SourceID=@id"
                    Using rd = cmd.ExecuteReader()
                        If rd.Read() Then
                            If CStr(rd("SourceHash")) <> hash Then Throw New ApplicationException("الحركة تغيرت بعد الترحيل؛ تحتاج تسوية محاسبية.")
                            Return CInt(rd("JournalID"))
                        End If
                    End Using

                    ' MovementDate keeps its time while the cutover holds only a date, so any time
                    ' on the start day passes.
                    If IsDBNull(row("MovementDate")) OrElse CDate(row("MovementDate")) < CDate(cutover) Then Throw New ApplicationException("الحركة سابقة لتاريخ البداية أو بلا تاريخ؛ تحت المراجعة.")
                    If isShift Then
                        If IsDBNull(row("Status")) OrElse CInt(row("Status")) <> 1 Then Throw New ApplicationException("لا يمكن ترحيل شيفت غير مغلق.")
                        If IsDBNull(row("DifferenceAmount")) Then Throw New ApplicationException("فرق الشيفت غير محدد؛ يحتاج مراجعة قبل ترحيل التسليم.")
                        If IsDBNull(row("ActualCashAmount")) OrElse IsDBNull(row("RemainingAmount")) OrElse IsDBNull(row("TransferAmount")) Then Throw New ApplicationException("بيانات تسليم الشيفت ناقصة.")
                        ' The shift must balance: actual cash 100 with transfer 70 and remaining
                        ' 30 passes, while remaining 20 is refused.
                        If CDec(row("ActualCashAmount")) < Decimal.Zero OrElse CDec(row("RemainingAmount")) < Decimal.Zero OrElse CDec(row("ActualCashAmount")) <> CDec(row("TransferAmount")) + CDec(row("RemainingAmount")) Then Throw New ApplicationException("النقدية الفعلية لا تطابق المسلّم والمتبقي.")
                    ElseIf CStr(row("OperationName")) <> "صرف" AndAlso CStr(row("OperationName")) <> "توريد" Then
                        Throw New ApplicationException("نوع العملية غير مدعوم للترحيل الآلي.")
                    End If

                    Dim fromAccount = ResolveTransferAccount(cmd, row, "From")
                    Dim transferAmount = CDec(row("Amount"))
                    Dim lines As New List(Of AccountingJournalLine)
                    ' Movements always get the transfer pair, even at zero. A shift with a zero or
                    ' negative amount gets no transfer lines and may post only its difference.
                    If transferAmount > Decimal.Zero OrElse Not isShift Then
                        Dim toAccount = ResolveTransferAccount(cmd, row, "To")
                        lines.Add(New AccountingJournalLine With {.AccountID = toAccount, .Debit = transferAmount})
                        lines.Add(New AccountingJournalLine With {.AccountID = fromAccount, .Credit = transferAmount})
                    End If

                    If isShift Then
                        ' A positive difference debits the cash point account and credits the
                        ' holding account. For example, 5 gives fromAccount debit 5 and
                        ' differenceAccount credit 5, while −5 reverses the sides. Rounding to 2
                        ' places matches the decimal(18,2) line parameters.
                        Dim differencePost = Math.Round(ShiftDifferenceToPost(cmd, movementId, CDec(row("DifferenceAmount"))), 2, MidpointRounding.AwayFromZero)
                        If Decimal.Compare(differencePost, Decimal.Zero) <> 0 Then
                            Dim differenceAccount = CashDifferenceHoldingAccount(cmd)
                            lines.Add(New AccountingJournalLine With {.AccountID = fromAccount, .Debit = Math.Max(differencePost, 0D), .Credit = Math.Max(-differencePost, 0D)})
                            lines.Add(New AccountingJournalLine With {.AccountID = differenceAccount, .Debit = Math.Max(-differencePost, 0D), .Credit = Math.Max(differencePost, 0D)})
                        End If
                    End If

                    ValidateJournal("تحويل نقدية", lines)
                    cmd.Parameters.AddWithValue("@date", CDate(row("MovementDate")).Date) : cmd.Parameters.AddWithValue("@user", userName)
                    cmd.Parameters.AddWithValue("@description", If(isShift, "تسليم شيفت رقم ", "تحويل نقدية — حركة رقم ") & movementId.ToString)
                    ' The journal ID is read as the scalar from the SQL appended by
                    ' JournalAuditSql, since the INSERT itself returns no result set.
                    cmd.CommandText = "INSERT dbo.AccountingJournal(EntryDate,Description,CreatedBy) VALUES(@date,@description,@user); " & JournalAuditSql()
                    Dim journalId = CInt(cmd.ExecuteScalar())
                    cmd.Parameters.AddWithValue("@journal", journalId) : cmd.Parameters.AddWithValue("@line_account", 0)
                    Dim debit = cmd.Parameters.Add("@line_debit", SqlDbType.Decimal) : debit.Precision = 18 : debit.Scale = 2
                    Dim credit = cmd.Parameters.Add("@line_credit", SqlDbType.Decimal) : credit.Precision = 18 : credit.Scale = 2
                    ' One prepared INSERT is rerun per line, and only the account, debit and
                    ' credit values change.
                    cmd.CommandText = "INSERT dbo.AccountingJournalLine(JournalID,AccountID,Debit,Credit,Description) VALUES(@journal,@line_account,@line_debit,@line_credit,@description)"
                    For Each l In lines
                        cmd.Parameters("@line_account").Value = l.AccountID : debit.Value = l.Debit : credit.Value = l.Credit : cmd.ExecuteNonQuery()
                    Next
                    ' Storing the hash with the journal makes later calls for this source return
                    ' this journal, or refuse if the source changed.
                    cmd.Parameters.AddWithValue("@hash", hash) : cmd.CommandText = "INSERT dbo.AccountingSourcePosting(SourceKind,SourceID,SourceHash,JournalID) VALUES(@kind,@id,@hash,@journal);" : cmd.ExecuteNonQuery()
                    tx.Commit()
                    Return journalId
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Turns one side of the row into a mapped ledger account. The finance account's stored type
    ''' must match the side's type key, and both accounts must be active, with the ledger account a
    ''' non-group Category 1 account.
    ''' </summary>
    Private Function ResolveTransferAccount(cmd As SqlCommand, row As DataRow, side As String) As Integer
        Dim typeKey = Convert.ToString(row(side & "TypeKey"))
        Dim accountType As Integer
        Select Case typeKey
            Case "SAFE" : accountType = FinanceAccountType.Safe
            Case "POS_POINT" : accountType = FinanceAccountType.PosPoint
            Case "BANK" : accountType = FinanceAccountType.Bank
            Case "EWALLET" : accountType = FinanceAccountType.EWallet
            Case Else : Throw New ApplicationException("هذه الحركة ليست تحويلًا بين حسابين ماليين؛ تحتاج قاعدة ترحيل أخرى.")
        End Select
        If IsDBNull(row(side & "EntityID")) Then Throw New ApplicationException("معرف الحساب المالي ناقص.")
        ' The same command is used for the From side and then the To side. Parameter names must be
        ' unique in the collection, so the earlier values are removed before re-adding.
        If cmd.Parameters.Contains("@finance") Then cmd.Parameters.RemoveAt("@finance")
        If cmd.Parameters.Contains("@type") Then cmd.Parameters.RemoveAt("@type")
        cmd.Parameters.AddWithValue("@finance", CInt(row(side & "EntityID"))) : cmd.Parameters.AddWithValue("@type", accountType)
        ' This replaces the caller's CommandText, so the caller sets its next statement after this
        ' returns.
        cmd.CommandText = "SELECT a.AccountID FROM dbo.AccountingFinanceMap m WITH(HOLDLOCK) JOIN dbo.AccountingAccount a WITH(HOLDLOCK) ON a.AccountID=m.AccountID JOIN dbo.FinanceAccount f ON f.AccountID=m.FinanceAccountID WHERE f.AccountID=@finance AND f.AccountType=@type AND f.IsActive=1 AND a.IsActive=1 AND a.IsGroup=0 AND a.Category=1"
        Dim result = cmd.ExecuteScalar()
        If result Is Nothing Then Throw New ApplicationException("ربط الحساب المالي بالشجرة ناقص أو غير صالح.")
        Return CInt(result)
    End Function
End Module
