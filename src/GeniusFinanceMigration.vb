''' <summary>
''' ينقل حسابات الخزن والبنوك من Genius فقط عبر F_Cash_Store.
''' نوع الحساب داخل Genius nullable، لذلك نُقرّه عند الاختزال ولا نعتمد على تقدير خرائط.
''' </summary>
Public Module GeniusFinanceMigration

    ''' <summary>
    ''' Reads every cash-store row from the source database and joins its bank by id, then hands the
    ''' raw table to BuildGeniusFinanceRows, so all validation runs before anything touches the
    ''' target.
    ''' </summary>
    Public Function LoadGeniusFinanceAccounts(sourceConnectionString As String) As System.Data.DataTable
        Dim dt As New System.Data.DataTable()
        Using cn As New System.Data.SqlClient.SqlConnection(sourceConnectionString)
            cn.Open()
            Using adapter As New System.Data.SqlClient.SqlDataAdapter(
                "SELECT f.fcs_id,f.fcs_code,f.fcs_name_ar,f.fcs_name_en,f.fcs_type,f.fcs_current_balance,f.fcs_account_number,f.fcs_bank_id,b.bnk_name_ar,b.bnk_name_en,b.bnk_visa_fee_per FROM dbo.F_Cash_Store f LEFT JOIN dbo.Bank b ON b.bnk_id=f.fcs_bank_id",
                cn)
                ' Allows up to 180 seconds for the read, instead of the default command timeout.
                adapter.SelectCommand.CommandTimeout = 180
                adapter.Fill(dt)
            End Using
        End Using
        Return BuildGeniusFinanceRows(dt)
    End Function

    ''' <summary>
    ''' Turns raw F_Cash_Store rows into the six-column shape that ImportGeniusFinanceAccounts
    ''' expects. It throws on the first invalid row, so a caller gets either a fully checked table
    ''' or nothing.
    ''' </summary>
    Public Function BuildGeniusFinanceRows(source As System.Data.DataTable) As System.Data.DataTable
        Dim out As New System.Data.DataTable()
        out.Columns.Add("SourceKey", GetType(String))
        out.Columns.Add("AccountType", GetType(Integer))
        out.Columns.Add("AccountCode", GetType(String))
        out.Columns.Add("AccountName", GetType(String))
        out.Columns.Add("Balance", GetType(Decimal))
        out.Columns.Add("Notes", GetType(String))

        ' Both sets compare case-insensitively, so "a1" and "A1" count as the same key.
        Dim usedSources As New System.Collections.Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)
        Dim usedCodes As New System.Collections.Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)
        For Each row As System.Data.DataRow In source.Rows
            ' Convert.ToString turns a DBNull into an empty string, so a missing id or code
            ' becomes "" and is rejected by the check below.
            Dim sourceId As String = System.Convert.ToString(row("fcs_id"), System.Globalization.CultureInfo.InvariantCulture).Trim()
            Dim code As String = System.Convert.ToString(row("fcs_code"), System.Globalization.CultureInfo.InvariantCulture).Trim()
            Dim name As String = System.Convert.ToString(row("fcs_name_ar")).Trim()
            ' Falls back to the English name only when the Arabic name is empty or null.
            If name = "" Then name = System.Convert.ToString(row("fcs_name_en")).Trim()

            Dim sourceType As String = System.Convert.ToString(row("fcs_type"), System.Globalization.CultureInfo.InvariantCulture).Trim()
            Dim accountType As Integer
            ' Only the source values "1", "2" and "3" are accepted. A null type arrives here as ""
            ' and fails, so an account never gets a guessed type.
            Select Case sourceType
                Case "1" : accountType = FinanceAccountType.PosPoint
                Case "2" : accountType = FinanceAccountType.Safe
                Case "3" : accountType = FinanceAccountType.Bank ' بنك
                Case Else
                    Throw New System.InvalidOperationException("نوع حساب غير معروف في F_Cash_Store: " & sourceId)
            End Select

            ' The limits keep values within the target columns. For example, a 60-character id
            ' becomes the 64-character key "FCS:" + id, which fits the NVARCHAR(80)
            ' GeniusSourceKey.
            If sourceId = "" OrElse sourceId.Length > 60 OrElse code = "" OrElse code.Length > 50 OrElse name = "" OrElse name.Length > 150 Then
                Throw New System.InvalidOperationException("راجع كود واسم الحساب بالمصدر: " & sourceId)
            End If
            ' Codes are unique per type: "2:001" and "3:001" can both exist, but a second "2:001"
            ' throws.
            If Not usedSources.Add(sourceId) OrElse Not usedCodes.Add(accountType.ToString() & ":" & code) Then
                Throw New System.InvalidOperationException("حساب مكرر بالمصدر: " & code)
            End If
            If IsDBNull(row("fcs_current_balance")) Then
                Throw New System.InvalidOperationException("الرصيد غير محدد للحساب: " & code)
            End If
            Dim balance As Decimal = System.Convert.ToDecimal(row("fcs_current_balance"), System.Globalization.CultureInfo.InvariantCulture)
            ' 99999999999999.9999 is the largest value with 14 integer and 4 fractional digits,
            ' matching DECIMAL(18,4). A balance of 12.34567 differs from its 4-place rounding of
            ' 12.3457, so it is rejected rather than silently rounded.
            If System.Math.Abs(balance) > 99999999999999.9999D OrElse balance <> System.Decimal.Round(balance, 4) Then
                Throw New System.InvalidOperationException("رصيد خارج النطاق: " & code)
            End If

            Dim notes As String = "Genius / F_Cash_Store / " & sourceId & " | " & System.Convert.ToString(row("fcs_name_en")).Trim()
            If accountType = FinanceAccountType.Bank Then
                ' A non-zero bank id with both bank names null means the LEFT JOIN found no Bank
                ' row.
                If Not IsDBNull(row("fcs_bank_id")) AndAlso System.Convert.ToInt32(row("fcs_bank_id")) <> 0 AndAlso IsDBNull(row("bnk_name_ar")) AndAlso IsDBNull(row("bnk_name_en")) Then
                    Throw New System.InvalidOperationException("بيانات البنك المرتبط غير موجودة للحساب: " & code)
                End If
                notes &= " | البنك: " & System.Convert.ToString(row("bnk_name_ar")) & " / " & System.Convert.ToString(row("bnk_name_en")) & " | رقم الحساب: " & System.Convert.ToString(row("fcs_account_number")) & " | عمولة فيزا %: " & System.Convert.ToString(row("bnk_visa_fee_per"), System.Globalization.CultureInfo.InvariantCulture)
            End If
            ' The 500-character limit is checked after the bank details are appended, because
            ' those details make up most of the length.
            If notes.Length > 500 Then Throw New System.InvalidOperationException("بيانات الحساب البنكي أطول من المساحة المتاحة: " & code)
            ' The "FCS:" prefix on the id is what the import later matches against
            ' GeniusSourceKey.
            out.Rows.Add("FCS:" & sourceId, accountType, code, name, balance, notes)
        Next
        Return out
    End Function

    ''' <summary>
    ''' Inserts or updates each prepared row in the target inside one serializable transaction and
    ''' returns the number of input rows. The run is all or nothing: any rejected row rolls back
    ''' everything.
    ''' </summary>
    Public Function ImportGeniusFinanceAccounts(targetConnectionString As String, rows As System.Data.DataTable) As Integer
        If rows Is Nothing OrElse rows.Rows.Count = 0 Then Throw New System.InvalidOperationException("لا توجد حسابات مالية صالحة للنقل.")
        If Not FinanceAccountHelper.EnsureFinanceAccountSchema(targetConnectionString) Then Throw New System.InvalidOperationException("تعذر تجهيز الحسابات المالية.")

        Using cn As New System.Data.SqlClient.SqlConnection(targetConnectionString)
            cn.Open()
            ' Serializable isolation, together with the UPDLOCK/HOLDLOCK hints below, holds the
            ' checked ranges until commit.
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                ' XACT_ABORT makes any SQL error roll back the whole transaction, including these
                ' column additions. LOCK_TIMEOUT makes a blocked statement fail after 15000 ms
                ' instead of waiting.
                Using cmd As New System.Data.SqlClient.SqlCommand("SET XACT_ABORT ON; SET LOCK_TIMEOUT 15000;" & vbLf &
"IF COL_LENGTH('dbo.FinanceAccount','GeniusSourceKey') IS NULL ALTER TABLE dbo.FinanceAccount ADD GeniusSourceKey NVARCHAR(80) NULL;" & vbLf &
"IF COL_LENGTH('dbo.FinanceAccount','GeniusImportedBalance') IS NULL ALTER TABLE dbo.FinanceAccount ADD GeniusImportedBalance DECIMAL(18,4) NULL;", cn, tx)
                    cmd.ExecuteNonQuery()
                End Using

                ' Balances may only be loaded while these tables are empty. Tables that don't
                ' exist are skipped, and the locks stop rows from appearing until commit.
                For Each guardedTable As String In New String() {"AccountingJournal", "FinanceMovement", "PosShift"}
                    Using guard As New System.Data.SqlClient.SqlCommand("IF OBJECT_ID('dbo." & guardedTable & "','U') IS NOT NULL EXEC(N'SELECT TOP(1) 1 FROM dbo.[" & guardedTable & "] WITH(UPDLOCK,HOLDLOCK)')", cn, tx)
                        ' ExecuteScalar returns Nothing when a table is empty or missing, and 1
                        ' when a row exists.
                        If guard.ExecuteScalar() IsNot Nothing Then Throw New System.InvalidOperationException("توجد حركات أو شيفتات أو قيود محاسبية في قاعدة الاستقبال؛ نقل الأرصدة متاح قبل بدء التشغيل فقط.")
                    End Using
                Next

                For Each row As System.Data.DataRow In rows.Rows
                    ' Looks for an earlier import of the same source account by its key.
                    Using find As New System.Data.SqlClient.SqlCommand("SELECT AccountID,CurrentBalance,GeniusImportedBalance,AccountType FROM dbo.FinanceAccount WITH(UPDLOCK,HOLDLOCK) WHERE GeniusSourceKey=@key", cn, tx)
                        find.Parameters.AddWithValue("@key", row("SourceKey"))
                        Dim accountId As Integer = 0
                        Using r = find.ExecuteReader()
                            If r.Read() Then
                                accountId = r.GetInt32(0)
                                ' A re-run is allowed only if the account still has the type and
                                ' balance written by the last import. If CurrentBalance no longer
                                ' equals GeniusImportedBalance, or the latter is null, the account
                                ' was changed locally.
                                If (r.IsDBNull(2) OrElse r.GetDecimal(1) <> r.GetDecimal(2)) OrElse r.GetInt32(3) <> CInt(row("AccountType")) Then
                                    Throw New System.InvalidOperationException("تم تعديل الحساب بعد النقل؛ راجع رصيده قبل إعادة النقل: " & CStr(row("AccountCode")))
                                End If
                                ' A second row with the same key means the binding itself is
                                ' ambiguous.
                                If r.Read() Then Throw New System.InvalidOperationException("ربط حساب مكرر في قاعدة الاستقبال.")
                            End If
                        End Using

                        ' The same command is reused, so @key stays bound for the INSERT below.
                        ' When accountId is 0, @id is 0.
                        find.Parameters.AddWithValue("@id", accountId)
                        find.Parameters.AddWithValue("@type", row("AccountType"))
                        find.Parameters.AddWithValue("@code", row("AccountCode"))
                        find.Parameters.AddWithValue("@name", row("AccountName"))
                        find.Parameters.AddWithValue("@balance", row("Balance"))
                        find.Parameters.AddWithValue("@notes", row("Notes"))
                        ' Looks for a different account that already uses this type and trimmed
                        ' code. For a new account, it checks every row whose AccountID is not 0.
                        find.CommandText = "SELECT COUNT(*) FROM dbo.FinanceAccount WITH(UPDLOCK,HOLDLOCK) WHERE AccountType=@type AND LTRIM(RTRIM(AccountCode))=@code AND AccountID<>@id"
                        If CInt(find.ExecuteScalar()) > 0 Then Throw New System.InvalidOperationException("يوجد حساب آخر بنفس النوع والكود؛ راجعه قبل النقل: " & CStr(row("AccountCode")))

                        ' Writing the balance into both CurrentBalance and GeniusImportedBalance
                        ' gives the next run the baseline that the check above compares against.
                        ' The UPDATE leaves AccountType as is, because a type change was already
                        ' rejected.
                        find.CommandText = If(accountId = 0,
                            "INSERT dbo.FinanceAccount(AccountType,AccountCode,AccountName,CurrentBalance,IsActive,Notes,GeniusSourceKey,GeniusImportedBalance) VALUES(@type,@code,@name,@balance,1,@notes,@key,@balance)",
                            "UPDATE dbo.FinanceAccount SET AccountCode=@code,AccountName=@name,CurrentBalance=@balance,Notes=@notes,GeniusImportedBalance=@balance WHERE AccountID=@id")
                        find.ExecuteNonQuery()
                    End Using
                Next
                tx.Commit()
            End Using
        End Using
        ' The count covers inserts and updates together.
        Return rows.Rows.Count
    End Function

End Module
