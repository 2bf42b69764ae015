' Builds finance account statements from a SQL Server database whose optional tables and columns
' vary, and exports them to Excel. ReadSchema lists the existing dbo columns, and Col,
' AccountMatch, AddSource and AddDocument use that list to assemble one UNION ALL query
' (BuildSources) whose parts share ten columns. LoadFinanceAccountStatement and the balance
' helpers run that query with the parameters @id, @type and @key, plus @before or @open where
' their outer filters need them. BuildStatement turns the raw rows into an opening row, dated
' movement rows with a running balance, and totals, and ExportFinanceAccountStatement writes that
' result to a workbook.
Imports System.Data.SqlClient
Public Module FinanceAccountStatementHelper
    ''' <summary>
    ''' Returns every account except AccountType 4, with a display text and two Boolean flags
    ''' (IsInsta, IsWallet) that are filled from past payment usage, a per-code default account and
    ''' name patterns.
    ''' </summary>
    Public Function LoadStatementAccounts(connectionString As String) As DataTable
        Dim accounts As New DataTable()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' The display text joins the code and the name, and adds a marker for rows with
            ' IsActive=0; ISNULL keeps AccountCode from being DBNull, which the CStr call further
            ' down relies on.
            Using adapter As New SqlDataAdapter("SELECT AccountID,AccountType,ISNULL(AccountCode,N'') AS AccountCode,AccountName, ISNULL(AccountCode,N'')+N' - '+AccountName+CASE WHEN IsActive=0 THEN N' (غير نشط)' ELSE N'' END AS DisplayText FROM dbo.FinanceAccount WHERE AccountType<>4 ORDER BY AccountName,AccountID", connection)
                adapter.Fill(accounts)
            End Using

            ' These two columns are added after Fill, so they start as DBNull and every row gets a
            ' value in the final loop.
            accounts.Columns.Add("IsInsta", GetType(Boolean))
            accounts.Columns.Add("IsWallet", GetType(Boolean))
            ' The schema set decides which payment tables and columns can appear in the SQL, so
            ' the queries still run on databases that lack some of them.
            Dim schema = ReadSchema(connection, Nothing)
            Dim instaIds As New HashSet(Of Integer)()
            Dim walletIds As New HashSet(Of Integer)()

            ' A table is queried only if it has FinanceAccountID, because the usage scan collects
            ' account IDs from that column.
            For Each payTable In New String() {"Invoice_Payment", "InvoiceInfo", "SalesReturn", "PurchaseReturn"}
                If Not schema.Contains($"{payTable}.FinanceAccountID") Then Continue For
                Dim methodExpr = Col(schema, payTable, "p", "PaymentMethodCode", "0")
                Dim modeExpr = Col(schema, payTable, "p", "PaymentMode", "N''")
                ' Each distinct account/kind pair is classified as 6 when the method code is 6 or
                ' the mode text is one of the two insta spellings; otherwise it is 7. Rows with a
                ' zero or null account are skipped.
                Using cmd As New SqlCommand($"SELECT DISTINCT p.FinanceAccountID,CASE WHEN {methodExpr}=6 OR {modeExpr} IN(N'انستاباي',N'انستاباى') THEN 6 ELSE 7 END FROM dbo.[{payTable}] p WHERE ISNULL(p.FinanceAccountID,0)>0 AND ({methodExpr} IN(6,7) OR {modeExpr} IN(N'انستاباي',N'انستاباى',N'محفظة'))", connection)
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            ' The CASE returns only 6 or 7, so the Else branch collects the wallet
                            ' kind (7).
                            If reader.GetInt32(1) = 6 Then
                                instaIds.Add(reader.GetInt32(0))
                            Else
                                walletIds.Add(reader.GetInt32(0))
                            End If
                        End While
                    End Using
                End Using
            Next

            ' For each code, picks one active AccountType 3 account as a default and adds it to
            ' the matching set, even if no payment has used it yet.
            For Each methodCode In New Integer() {6, 7}
                ' The ranking puts name or code matches first (0). For 7, a wallet match ranks 0,
                ' a plain account 10 and an insta-looking one 20, so an insta account is the last
                ' choice as the wallet default.
                Dim pick = If(methodCode = 6,
                    "CASE WHEN UPPER(ISNULL(AccountCode,N'')) LIKE N'%INSTA%' OR UPPER(AccountName) LIKE N'%INSTA%' OR AccountName LIKE N'%انستا%' THEN 0 ELSE 100 END",
                    "CASE WHEN UPPER(ISNULL(AccountCode,N'')) LIKE N'%WALLET%' OR AccountName LIKE N'%محفظة%' THEN 0 WHEN UPPER(ISNULL(AccountCode,N'')) LIKE N'%INSTA%' OR AccountName LIKE N'%انستا%' THEN 20 ELSE 10 END")
                ' TOP 1 ordered by the rank and then AccountID gives a fixed choice when several
                ' accounts tie.
                Using cmd As New SqlCommand($"SELECT TOP 1 AccountID FROM dbo.FinanceAccount WHERE AccountType=3 AND IsActive=1 ORDER BY {pick},AccountID", connection)
                    Dim id = cmd.ExecuteScalar()
                    ' ExecuteScalar returns Nothing when no active AccountType 3 account exists,
                    ' and then nothing is added.
                    If id IsNot Nothing Then
                        If methodCode = 6 Then
                            instaIds.Add(CInt(id))
                        Else
                            walletIds.Add(CInt(id))
                        End If
                    End If
                End Using
            Next

            For Each row As DataRow In accounts.Rows
                Dim text As String = (CStr(row("AccountCode")) & " " & CStr(row("AccountName"))).ToUpperInvariant()
                ' The text is upper-cased first, so the Latin INSTA test matches any letter case;
                ' the two Arabic spellings are compared as written.
                Dim looksInsta As Boolean = text.Contains("INSTA") OrElse text.Contains("انستا") OrElse text.Contains("إنستا")
                ' Past use or the default choice wins; otherwise the name test decides. For
                ' example, an account named "Main Safe" that no payment used gets IsInsta False.
                row("IsInsta") = If(instaIds.Contains(CInt(row("AccountID"))), True, looksInsta)
                ' An account is flagged as a wallet when it is in walletIds or its name does not
                ' look insta, so that same "Main Safe" account gets IsWallet True.
                row("IsWallet") = walletIds.Contains(CInt(row("AccountID"))) OrElse Not looksInsta
            Next
        End Using
        Return accounts
    End Function

    ''' <summary>
    ''' Returns "Table.Column" keys for the dbo schema. The transaction parameter lets callers read
    ''' the schema inside their open transaction.
    ''' </summary>
    Private Function ReadSchema(cn As SqlConnection, tx As SqlTransaction) As HashSet(Of String)
        ' Comparing keys case-insensitively lets lookups such as "PosShift.CashPointID" match
        ' whatever casing the catalog returns.
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand("SELECT TABLE_NAME,COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA='dbo'", cn, tx)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    result.Add($"{reader.GetString(0)}.{reader.GetString(1)}")
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns a null-safe column reference when the column exists, else the fallback SQL literal.
    ''' For example, if InvoiceInfo has no InvoiceStatus, ("InvoiceInfo","ii","InvoiceStatus","1")
    ''' yields just "1", so "1&lt;&gt;2" keeps every invoice.
    ''' </summary>
    Private Function Col(schema As HashSet(Of String), table As String, aliasName As String, name As String, fallback As String) As String
        Return If(schema.Contains($"{table}.{name}"), $"ISNULL({aliasName}.[{name}],{fallback})", fallback)
    End Function

    ''' <summary>
    ''' Wraps a mode expression in a trimmed IN test; the empty string is in the list, so a blank or
    ''' missing mode counts as cash.
    ''' </summary>
    Private Function CashMode(expression As String) As String
        Return $"LTRIM(RTRIM({expression})) IN(N'',N'نقدا',N'نقدي',N'نقدى',N'كاش')"
    End Function

    Private Function AccountMatch(schema As HashSet(Of String), table As String, aliasName As String, cashCondition As String) As String
        Dim own = Col(schema, table, aliasName, "FinanceAccountID", "0")
        Dim historical = "1=0"
        ' Without a ShiftID column or PosShift.CashPointID, the fallback branch stays the
        ' always-false "1=0", so unassigned rows are never claimed.
        If schema.Contains($"{table}.ShiftID") AndAlso schema.Contains("PosShift.CashPointID") Then
            historical = "@type=1 AND " & cashCondition & " AND EXISTS(SELECT 1 FROM dbo.PosShift sx WHERE sx.ShiftID=" & aliasName & ".ShiftID AND sx.CashPointID=@id)"
        End If
        ' The outer parentheses keep the OR inside when callers append further conditions with
        ' AND.
        Return "(" & own & "=@id OR (" & own & "=0 AND (" & historical & ")))"
    End Function

    ''' <summary>
    ''' Every part must produce the same ten columns in the same order and types for UNION ALL,
    ''' which is why each value is wrapped in a fixed CAST here.
    ''' </summary>
    Private Sub AddSource(parts As List(Of String), dateSql As String, source As String,
                          idSql As String, refSql As String, description As String,
                          incoming As String, outgoing As String, userSql As String,
                          notes As String, fromSql As String, whereSql As String, Optional sortOrder As Integer = 10)
        ' SortOrder sets the order among movements that share a timestamp: 0 for opening custody,
        ' 10 by default, then 20 and 30 for shift closing entries; the balance-before query also
        ' filters on 10.
        parts.Add("SELECT CAST(" & dateSql & " AS datetime) AS MovementDate," &
                  "N'" & source & "' AS Source," &
                  "CAST(" & idSql & " AS bigint) AS SourceID," &
                  "CAST(" & refSql & " AS nvarchar(150)) AS Reference," &
                  description & " AS Description," &
                  "CAST(" & incoming & " AS decimal(19,4)) AS Incoming," &
                  "CAST(" & outgoing & " AS decimal(19,4)) AS Outgoing," &
                  userSql & " AS UserName," &
                  notes & " AS Notes," &
                  sortOrder.ToString() & " AS SortOrder " &
                  "FROM " & fromSql & " WHERE " & whereSql)
    End Sub

    Private Function BuildSources(s As HashSet(Of String)) As String
        Dim p As New List(Of String)
        If s.Contains("FinanceMovement.MovementID") Then
            ' Type keys are trimmed and upper-cased before the comparison with @key, which the
            ' callers set to an upper-case name that follows from the account type.
            Dim fromCond = "fm.FromEntityID=@id AND UPPER(LTRIM(RTRIM(fm.FromTypeKey)))=@key"
            Dim toCond = "fm.ToEntityID=@id AND UPPER(LTRIM(RTRIM(fm.ToTypeKey)))=@key"
            ' A movement is incoming when the account is on the To side and outgoing when it is on
            ' the From side. A movement with both sides matching gives one row holding both
            ' amounts, so its net is zero.
            AddSource(p, "fm.MovementDate", "حركة مالية",
                      "fm.MovementID", "N'FM-'+CONVERT(nvarchar(30),fm.MovementID)",
                      "ISNULL(fm.OperationName,N'')+N' / '+ISNULL(fm.Reason,N'')+N' — من '+ISNULL(fm.FromEntityName,N'')+N' إلى '+ISNULL(fm.ToEntityName,N'')",
                      "CASE WHEN " & toCond & " THEN ISNULL(fm.Amount,0) ELSE 0 END",
                      "CASE WHEN " & fromCond & " THEN ISNULL(fm.Amount,0) ELSE 0 END",
                      Col(s, "FinanceMovement", "fm", "CreatedByUserName", "N''"),
                      Col(s, "FinanceMovement", "fm", "Notes", "N''"),
                      "dbo.FinanceMovement fm", "(" & fromCond & ") OR (" & toCond & ")")
        End If

        If s.Contains("InvoiceInfo.Inv_ID") Then
            ' InvoiceStatus 2 is excluded from all invoice sources; without the column, the
            ' fallback "1" keeps every invoice.
            Dim active = Col(s, "InvoiceInfo", "ii", "InvoiceStatus", "1") & "<>2"
            ' When split payment rows exist, each payment row becomes a separate collection, and
            ' invoices without payment rows are handled by the parent-only part below.
            Dim hasSplit = s.Contains("Invoice_Payment.InvoiceID")
            If hasSplit Then
                Dim payMode = Col(s, "Invoice_Payment", "ip", "PaymentMode", "N''")
                Dim payCode = Col(s, "Invoice_Payment", "ip", "PaymentMethodCode", "0")
                ' The effective method is the row's own code when it is positive, otherwise a code
                ' from the mode text (1 to 7), otherwise the parent invoice code. For example,
                ' code 0 with a delivery mode gives 2, which counts as cash.
                Dim effectiveCode = "CASE WHEN " & payCode & ">0 THEN " & payCode &
                    " WHEN " & payMode & " IN(N'نقدا',N'نقدي',N'نقدى',N'كاش') THEN 1 " &
                    "WHEN " & payMode & " IN(N'توصيل منزلي',N'توصيل منزلى') THEN 2 " &
                    "WHEN " & payMode & " IN(N'فيزا',N'فيزا كارت') THEN 3 " &
                    "WHEN " & payMode & " IN(N'أجل',N'آجل') THEN 4 " &
                    "WHEN " & payMode & "=N'تعاقد' THEN 5 " &
                    "WHEN " & payMode & " IN(N'انستاباي',N'انستاباى') THEN 6 " &
                    "WHEN " & payMode & "=N'محفظة' THEN 7 " &
                    "ELSE " & Col(s, "InvoiceInfo", "ii", "PaymentMethodCode", "0") & " END"
                Dim ledger = Col(s, "Invoice_Payment", "ip", "FinanceAccountID", "0")
                Dim parent = Col(s, "InvoiceInfo", "ii", "FinanceAccountID", "0")
                ' Codes 1 and 2 are the methods that can be assigned to a cash point through the
                ' shift fallback.
                Dim cashCondition = "(" & effectiveCode & ") IN(1,2)"
                Dim accountCondition = AccountMatch(s, "InvoiceInfo", "ii", cashCondition)
                ' An invoice with its own account and parent code 8 cannot supply the account for
                ' its payment rows; those rows must carry their own account or use the shift rule
                ' added next.
                Dim parentCondition = "(" & parent & "=0 OR " &
                    Col(s, "InvoiceInfo", "ii", "PaymentMethodCode", "0") & "<>8) AND " & accountCondition
                ' For code-8 invoices at a cash point, a cash-coded payment row with no account is
                ' assigned to the account through the shift that recorded the invoice.
                If s.Contains("InvoiceInfo.ShiftID") AndAlso s.Contains("PosShift.CashPointID") Then
                    parentCondition = "((" & parentCondition & ") OR (@type=1 AND " &
                        Col(s, "InvoiceInfo", "ii", "PaymentMethodCode", "0") & "=8 AND " &
                        cashCondition & " AND EXISTS(SELECT 1 FROM dbo.PosShift sx WHERE sx.ShiftID=ii.ShiftID AND sx.CashPointID=@id)))"
                End If
                ' The payment row's own account comes first; the parent conditions apply only when
                ' the row has no account (0).
                Dim ledgerCondition = "(" & ledger & "=@id OR (" & ledger & "=0 AND " & parentCondition & "))"
                ' The payment date is used when the column exists, otherwise the invoice date;
                ' effective codes 4 and 5 are never listed as collections.
                AddSource(p, Col(s, "Invoice_Payment", "ip", "PaymentDate", "ii.InvoiceDate"), "تحصيل بيع",
                          "ii.Inv_ID", "ii.InvoiceNo",
                          "N'تحصيل فاتورة بيع / '+" & payMode,
                          "ISNULL(ip.TotalPaid,0)", "0",
                          Col(s, "InvoiceInfo", "ii", "EmployeeSerial", "N''"),
                          Col(s, "Invoice_Payment", "ip", "PaymentReference", "N''"),
                          "dbo.InvoiceInfo ii INNER JOIN dbo.Invoice_Payment ip ON ip.InvoiceID=ii.Inv_ID",
                          active & " AND (" & effectiveCode & ") NOT IN(4,5) AND " & ledgerCondition)
            End If
            ' This filter stops an invoice from being counted both through its payment rows and
            ' through its own totals.
            Dim splitFilter = If(hasSplit,
                " AND NOT EXISTS(SELECT 1 FROM dbo.Invoice_Payment ip WHERE ip.InvoiceID=ii.Inv_ID)", "")
            ' The parent-only part checks the cash condition against the invoice's own code,
            ' because no payment row exists to supply one.
            Dim parentCashCondition = Col(s, "InvoiceInfo", "ii", "PaymentMethodCode", "0") & " IN(1,2)"
            AddSource(p, "ii.InvoiceDate", "تحصيل بيع", "ii.Inv_ID", "ii.InvoiceNo",
                      "N'تحصيل فاتورة بيع (بيانات الفاتورة)'",
                      "ISNULL(ii.TotalPaid,0)", "0",
                      Col(s, "InvoiceInfo", "ii", "EmployeeSerial", "N''"), "N''",
                      "dbo.InvoiceInfo ii",
                      active & splitFilter & " AND " & Col(s, "InvoiceInfo", "ii", "PaymentMethodCode", "0") &
                      " NOT IN(4,5,8) AND " & AccountMatch(s, "InvoiceInfo", "ii", parentCashCondition))
            ' For code-8 invoices without payment rows, only CashPaid plus HomeDeliveryPaid is
            ' credited, and only to the cash point whose shift recorded the invoice.
            If s.Contains("InvoiceInfo.ShiftID") AndAlso s.Contains("PosShift.CashPointID") Then
                Dim cashPartExpr = Col(s, "InvoiceInfo", "ii", "CashPaid", "0") & "+" & Col(s, "InvoiceInfo", "ii", "HomeDeliveryPaid", "0")
                AddSource(p, "ii.InvoiceDate", "تحصيل بيع", "ii.Inv_ID", "ii.InvoiceNo",
                          "N'الجزء النقدي من فاتورة مختلطة قديمة'",
                          cashPartExpr, "0", Col(s, "InvoiceInfo", "ii", "EmployeeSerial", "N''"),
                          "N'من قيم السداد المحفوظة في الفاتورة؛ بدون سجل دفعات تفصيلي'", "dbo.InvoiceInfo ii",
                          active & splitFilter & " AND @type=1 AND " & Col(s, "InvoiceInfo", "ii", "PaymentMethodCode", "0") &
                          "=8 AND EXISTS(SELECT 1 FROM dbo.PosShift sx WHERE sx.ShiftID=ii.ShiftID AND sx.CashPointID=@id)")
            End If
        End If

        ' Each call adds a document table only if it has the given ID column; the Boolean puts the
        ' amount in Incoming (True) or Outgoing (False).
        AddDocument(p, s, "SalesReturn", "SR_ID", "SRNo", "GrandTotal", False, "مرتجع بيع")
        AddDocument(p, s, "PurchaseReturn", "PR_ID", "PRNo", "GrandTotal", True, "مرتجع شراء")
        AddDocument(p, s, "Payment_2", "TC_ID", "TransactionID", "Amount", True, "سند قبض")
        AddDocument(p, s, "Payment", "T_ID", "TransactionID", "Amount", False, "سند دفع")
        AddDocument(p, s, "Voucher", "ID", "VoucherNo", "GrandTotal", False, "سند صرف")
        AddDocument(p, s, "Stock", "ST_ID", "InvoiceNo", "TotalPayment", False, "شراء نقدي")

        ' Shift entries use SortOrder 0, 20 and 30, so they sort around ordinary movements that
        ' share a timestamp and are left out of the balance-before query, which reads only 10.
        If s.Contains("PosShift.ShiftID") Then
            ' Only the earliest shift of each cash point gives opening custody (ties on OpenedAt
            ' go to the lower ShiftID); a later shift's opening is a carry-over and is not counted
            ' again. A negative balance becomes an outgoing amount.
            AddSource(p, "ps.OpenedAt", "عهدة افتتاحية", "ps.ShiftID", "ps.ShiftID",
                      "N'عهدة أول شيفت مسجلة'",
                      "CASE WHEN ps.OpeningBalance>0 THEN ps.OpeningBalance ELSE 0 END",
                      "CASE WHEN ps.OpeningBalance<0 THEN -ps.OpeningBalance ELSE 0 END",
                      Col(s, "PosShift", "ps", "OpenedByUserName", "N''"),
                      "N'افتتاح الشيفت التالي ترحيل للمتبقي وليس إيراداً جديداً'",
                      "dbo.PosShift ps",
                      "@type=1 AND ps.CashPointID=@id" &
                      " AND NOT EXISTS(SELECT 1 FROM dbo.PosShift old WHERE old.CashPointID=ps.CashPointID" &
                      " AND (old.OpenedAt<ps.OpenedAt OR (old.OpenedAt=ps.OpenedAt AND old.ShiftID<ps.ShiftID)))", 0)
            ' Closing entries need a non-zero Status and a ClosedAt date, which is also their
            ' movement date.
            Dim closedCondition = "ISNULL(ps.Status,0)<>0 AND ps.ClosedAt IS NOT NULL"
            AddSource(p, "ps.ClosedAt", "فرق جرد شيفت", "ps.ShiftID", "ps.ShiftID",
                      "N'فرق الجرد المسجل (الفعلي - المتوقع)'",
                      "CASE WHEN ps.DifferenceAmount>0 THEN ps.DifferenceAmount ELSE 0 END",
                      "CASE WHEN ps.DifferenceAmount<0 THEN -ps.DifferenceAmount ELSE 0 END",
                      Col(s, "PosShift", "ps", "ClosedByUserName", "N''"),
                      "N'فرق محفوظ عند التقفيل؛ ليس تحصيل مبيعات'",
                      "dbo.PosShift ps", closedCondition & " AND @type=1 AND ps.CashPointID=@id", 20)
            ' One transfer gives outgoing for the cash point and incoming for the destination
            ' account, so both accounts' statements see the same amount.
            AddSource(p, "ps.ClosedAt", "تسليم شيفت", "ps.ShiftID", "ps.ShiftID",
                      "N'تسليم من '+ISNULL(ps.CashPointName,N'')+N' إلى '+ISNULL(ps.DestinationAccountName,N'')",
                      "CASE WHEN ps.DestinationAccountID=@id THEN ISNULL(ps.TransferAmount,0) ELSE 0 END",
                      "CASE WHEN @type=1 AND ps.CashPointID=@id THEN ISNULL(ps.TransferAmount,0) ELSE 0 END",
                      Col(s, "PosShift", "ps", "ClosedByUserName", "N''"),
                      Col(s, "PosShift", "ps", "Notes", "N''"),
                      "dbo.PosShift ps", closedCondition &
                      " AND ((@type=1 AND ps.CashPointID=@id) OR ps.DestinationAccountID=@id)", 30)
        End If

        ' With no supported source the query would be empty, so an exception is thrown instead of
        ' running invalid SQL.
        If p.Count = 0 Then Throw New InvalidOperationException("لا توجد جداول حركات مالية متاحة لإعداد الكشف.")
        Return String.Join(vbCrLf & "UNION ALL" & vbCrLf, p)
    End Function

    ''' <summary>
    ''' Adds a statement source for a simple document table that has a date, an ID, a reference and
    ''' a single amount column; the table is skipped when its ID column is missing.
    ''' </summary>
    Private Sub AddDocument(parts As List(Of String), s As HashSet(Of String), table As String,
                            id As String, reference As String, amount As String,
                            isIncoming As Boolean, title As String)
        If Not s.Contains($"{table}.{id}") Then Return
        Dim paymentMode = Col(s, table, "d", "PaymentMode", "N''")
        Dim cashCondition = CashMode(paymentMode)
        ' Stock rows use the purchase type instead of the payment mode as the cash test.
        If table = "Stock" Then cashCondition = $"LTRIM(RTRIM({Col(s, table, "d", "PurchaseType", "N''")}))=N'كاش'"
        Dim condition = AccountMatch(s, table, "d", cashCondition)
        ' For Stock, the cash test applies even to rows that have their own account, so only cash
        ' purchases appear.
        If table = "Stock" Then condition &= " AND " & cashCondition
        condition &= " AND " & Col(s, table, "d", "IsDeleted", "0") & "=0 AND " & Col(s, table, "d", "IsSuspended", "0") & "=0"
        ' Documents linked to an existing finance movement are left out, so the amount is not
        ' counted again next to that movement's row.
        If s.Contains($"{table}.FinanceMovementID") AndAlso s.Contains("FinanceMovement.MovementID") Then
            condition &= " AND NOT EXISTS(SELECT 1 FROM dbo.FinanceMovement fm WHERE fm.MovementID=d.FinanceMovementID)"
        End If
        ' The amount column is referenced directly, so the table must have it whenever the ID
        ' column exists.
        Dim amountExpr = "ISNULL(d.[" & amount & "],0)"
        AddSource(parts, "d.[Date]", title, "d.[" & id & "]", "d.[" & reference & "]",
                  "N'" & title & " / '+" & paymentMode,
                  If(isIncoming, amountExpr, "0"), If(isIncoming, "0", amountExpr),
                  Col(s, table, "d", "EmployeeSerial", "N''"), "N''", "dbo.[" & table & "] d", condition)
    End Sub

    ''' <summary>
    ''' Validates input, reads the account and all matching movements in one transaction, derives a
    ''' starting basis and passes everything to BuildStatement.
    ''' </summary>
    Public Function LoadFinanceAccountStatement(connectionString As String, accountId As Integer,
                                               dateFrom As Date, dateTo As Date) As FinanceAccountStatementResult
        If accountId <= 0 Then Throw New ArgumentException("اختر الحساب أولاً.")
        ' Date.MaxValue is rejected because BuildStatement adds one day to dateTo, which would
        ' overflow.
        If dateTo.Date < dateFrom.Date OrElse dateTo.Date = Date.MaxValue.Date Then Throw New ArgumentException("فترة التقرير غير صحيحة.")

        Dim openingStored As Decimal
        Dim accountType As Integer
        Dim accountName As String
        Dim raw As New DataTable()
        Dim schema As HashSet(Of String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' RepeatableRead keeps the stored balance and the movement rows read under it
            ' consistent, because the basis below subtracts one from the other.
            Using tx As SqlTransaction = cn.BeginTransaction(IsolationLevel.RepeatableRead)
                Using meta As New SqlCommand("SELECT AccountType,AccountCode,AccountName,ISNULL(CurrentBalance,0) FROM dbo.FinanceAccount WHERE AccountID=@id", cn, tx)
                    meta.Parameters.Add("@id", SqlDbType.Int).Value = accountId
                    Using reader = meta.ExecuteReader()
                        If Not reader.Read() Then Throw New ArgumentException("الحساب غير موجود.")
                        accountType = reader.GetInt32(0)
                        accountName = Convert.ToString(reader(1)) & " - " & Convert.ToString(reader(2))
                        openingStored = Convert.ToDecimal(reader(3))
                    End Using
                End Using
                schema = ReadSchema(cn, tx)
                ' Rows whose incoming and outgoing are both zero are dropped. The ORDER BY matches
                ' the DataView sort in BuildStatement, so rows on the same timestamp keep a fixed
                ' order.
                Using cmd As New SqlCommand("SELECT * FROM (" & BuildSources(schema) & ") x WHERE Incoming<>0 OR Outgoing<>0 " &
                                            "ORDER BY MovementDate,SortOrder,Source,SourceID,Reference,Description,Incoming,Outgoing", cn, tx)
                    cmd.CommandTimeout = 120
                    cmd.Parameters.Add("@id", SqlDbType.Int).Value = accountId
                    cmd.Parameters.Add("@type", SqlDbType.Int).Value = accountType
                    ' The key follows the account type as an index (0 to 3); any other AccountType
                    ' makes this array access throw.
                    cmd.Parameters.Add("@key", SqlDbType.NVarChar, 20).Value = New String() {"SAFE", "POS_POINT", "BANK", "EWALLET"}(accountType)
                    Using adapter As New SqlDataAdapter(cmd)
                        adapter.Fill(raw)
                    End Using
                End Using
                tx.Commit()
            End Using
        End Using

        ' The net of every listed row, including rows after dateTo, because the stored balance is
        ' compared against the full history.
        Dim sourceNet = raw.AsEnumerable().Sum(Function(r) CDec(r("Incoming")) - CDec(r("Outgoing")))
        ' For non-cash-point accounts the basis is the part of the stored balance that the rows do
        ' not explain: stored 1,000 and net 700 give 300. A cash point starts at 0, because its
        ' opening custody is itself a row.
        Dim basis = If(accountType = 1, 0D, openingStored - sourceNet)
        Dim report = BuildStatement(raw, basis, accountName, dateFrom, dateTo)
        report.Note = If(accountType = 1,
            "الرصيد محسوب من الحركات والعهدة الأولى وفروق الجرد المحفوظة. افتتاح الشيفت التالي لا يُحتسب مرة ثانية.",
            "رصيد أول الفترة مُعاد بناؤه من الرصيد المحفوظ والحركات المتاحة؛ لا يمثل إثباتاً مستقلاً لرصيد تأسيسي قديم. قيمة الأساس: " & basis.ToString("N2"))
        report.Note &= " الحركات القديمة غير المرتبطة بحساب أو شيفت لا يمكن نسبتها لهذا الحساب."
        Return report
    End Function

    ''' <summary>
    ''' Returns the balance as it stood before a date, inside the caller's transaction; it returns 0
    ''' for a missing account or a type outside 0 to 3.
    ''' </summary>
    Friend Function FinanceBalanceBefore(cn As SqlConnection, tx As SqlTransaction,
                                         accountId As Integer, beforeDate As Date) As Decimal
        Dim accountType As Integer
        Dim stored As Decimal
        Using cmd As New SqlCommand("SELECT AccountType,ISNULL(CurrentBalance,0) FROM dbo.FinanceAccount WHERE AccountID=@id", cn, tx)
            cmd.Parameters.Add("@id", SqlDbType.Int).Value = accountId
            Using reader = cmd.ExecuteReader()
                If Not reader.Read() Then Return 0D
                accountType = reader.GetInt32(0)
                stored = Convert.ToDecimal(reader(1))
            End Using
        End Using
        ' This guard keeps the key array index in the helper within range.
        If accountType < 0 OrElse accountType > 3 Then Return 0D
        Dim schema = ReadSchema(cn, tx)
        Dim sourceBalance = FinanceStatementBalanceBefore(cn, tx, schema, accountId, accountType, stored, beforeDate)

        ' Split payments are listed by payment date, and this adjustment moves them to the invoice
        ' date. For an invoice dated before the cutoff and paid after it, the amount is added; in
        ' the reverse case it is subtracted.
        If schema.Contains("Invoice_Payment.PaymentDate") AndAlso
           schema.Contains("Invoice_Payment.FinanceAccountID") AndAlso
           schema.Contains("InvoiceInfo.ShiftID") AndAlso
           schema.Contains("PosShift.CashPointID") Then
            Dim splitCash = "ISNULL(ip.PaymentMethodCode,0) IN(1,2)"
            Dim parentCode = Col(schema, "InvoiceInfo", "ii", "PaymentMethodCode", "0")
            Dim parentMatch = "(" & Col(schema, "InvoiceInfo", "ii", "FinanceAccountID", "0") & "=0 OR " &
                parentCode & "<>8) AND " & AccountMatch(schema, "InvoiceInfo", "ii", splitCash)
            ' Unlike the statement source, this filter reads ip.PaymentMethodCode directly,
            ' without the mode-text mapping, and needs TotalPaid to be positive.
            Using adjust As New SqlCommand("SELECT ISNULL(SUM(" &
                "CASE WHEN ii.InvoiceDate<@before AND ISNULL(ip.PaymentDate,ii.InvoiceDate)>=@before THEN ip.TotalPaid " &
                "WHEN ii.InvoiceDate>=@before AND ISNULL(ip.PaymentDate,ii.InvoiceDate)<@before THEN -ip.TotalPaid " &
                "ELSE 0 END),0)" & vbLf &
                "FROM dbo.InvoiceInfo ii JOIN dbo.Invoice_Payment ip ON ip.InvoiceID=ii.Inv_ID" & vbLf &
                "WHERE " & Col(schema, "InvoiceInfo", "ii", "InvoiceStatus", "1") & "<>2 " &
                "AND ISNULL(ip.PaymentMethodCode,0) NOT IN(4,5) AND ISNULL(ip.TotalPaid,0)>0" & vbLf &
                "AND (ip.FinanceAccountID=@id OR (ISNULL(ip.FinanceAccountID,0)=0 AND ((" & parentMatch & ") OR (@type=1 AND " & parentCode & "=8 " &
                "AND " & splitCash & " AND EXISTS(SELECT 1 FROM dbo.PosShift ps WHERE ps.ShiftID=ii.ShiftID AND ps.CashPointID=@id)))))", cn, tx)
                adjust.Parameters.Add("@id", SqlDbType.Int).Value = accountId
                adjust.Parameters.Add("@type", SqlDbType.Int).Value = accountType
                adjust.Parameters.Add("@before", SqlDbType.DateTime).Value = beforeDate.Date
                sourceBalance += Convert.ToDecimal(adjust.ExecuteScalar())
            End Using
        End If
        Return sourceBalance
    End Function

    ''' <summary>
    ''' Computes the pre-cutoff balance: for cash points from the shifts open at the cutoff, for
    ''' other accounts from the stored balance and the source rows.
    ''' </summary>
    Private Function FinanceStatementBalanceBefore(cn As SqlConnection, tx As SqlTransaction,
                                                   schema As HashSet(Of String), accountId As Integer,
                                                   accountType As Integer, stored As Decimal,
                                                   beforeDate As Date) As Decimal
        ' A cash point's balance is the opening custody of the shifts open at the cutoff plus
        ' ordinary movements since the earliest of them.
        If accountType = 1 Then
            If Not schema.Contains("PosShift.CashPointID") Then Return 0D
            Dim opening As Object
            Dim firstOpening As Decimal
            ' Open means opened before the cutoff and not closed before it; the MIN opening time
            ' and the SUM of opening balances cover every such shift.
            Using cmd As New SqlCommand("SELECT MIN(OpenedAt),ISNULL(SUM(ISNULL(OpeningBalance,0)),0) FROM dbo.PosShift " &
                                        "WHERE CashPointID=@id AND OpenedAt<@before AND (ClosedAt IS NULL OR ClosedAt>=@before)", cn, tx)
                cmd.Parameters.Add("@id", SqlDbType.Int).Value = accountId
                cmd.Parameters.Add("@before", SqlDbType.DateTime).Value = beforeDate.Date
                Using reader = cmd.ExecuteReader()
                    reader.Read()
                    opening = reader(0)
                    firstOpening = Convert.ToDecimal(reader(1))
                End Using
            End Using
            ' No shift open at the cutoff gives a balance of 0.
            If IsDBNull(opening) Then Return 0D
            Dim laterNet As Decimal
            ' Only SortOrder 10 rows count here, which leaves out opening custody, closing
            ' differences and transfers. For example, a shift opened at 08:00 with 500, plus 200
            ' of sales before the cutoff, gives 700.
            Using cmd As New SqlCommand("SELECT ISNULL(SUM(Incoming-Outgoing),0) FROM (" & BuildSources(schema) & ") x " &
                                        "WHERE SortOrder=10 AND MovementDate>=@open AND MovementDate<@before", cn, tx)
                cmd.CommandTimeout = 120
                cmd.Parameters.Add("@id", SqlDbType.Int).Value = accountId
                cmd.Parameters.Add("@type", SqlDbType.Int).Value = accountType
                cmd.Parameters.Add("@key", SqlDbType.NVarChar, 20).Value = "POS_POINT"
                cmd.Parameters.Add("@open", SqlDbType.DateTime).Value = CDate(opening)
                cmd.Parameters.Add("@before", SqlDbType.DateTime).Value = beforeDate.Date
                laterNet = Convert.ToDecimal(cmd.ExecuteScalar())
            End Using
            Return firstOpening + laterNet
        End If

        Dim sourceNet As Decimal
        Dim beforeNet As Decimal
        ' One pass returns both the full-history net and the net before the cutoff.
        Using cmd As New SqlCommand("SELECT ISNULL(SUM(Incoming-Outgoing),0)," &
                                    "ISNULL(SUM(CASE WHEN MovementDate<@before THEN Incoming-Outgoing ELSE 0 END),0) " &
                                    "FROM (" & BuildSources(schema) & ") x", cn, tx)
            cmd.CommandTimeout = 120
            cmd.Parameters.Add("@id", SqlDbType.Int).Value = accountId
            cmd.Parameters.Add("@type", SqlDbType.Int).Value = accountType
            cmd.Parameters.Add("@key", SqlDbType.NVarChar, 20).Value = New String() {"SAFE", "POS_POINT", "BANK", "EWALLET"}(accountType)
            cmd.Parameters.Add("@before", SqlDbType.DateTime).Value = beforeDate.Date
            Using reader = cmd.ExecuteReader()
                reader.Read()
                sourceNet = Convert.ToDecimal(reader(0))
                beforeNet = Convert.ToDecimal(reader(1))
            End Using
        End Using
        ' As in the statement, the basis plus the pre-cutoff net is returned: stored 1,000, total
        ' 700 and before 400 give 300+400=700.
        Dim basis = If(accountType = 1, 0D, stored - sourceNet)
        Return basis + beforeNet
    End Function

    ''' <summary>
    ''' Shapes the raw rows into a display table: it folds pre-period rows into the opening balance,
    ''' then lists in-period rows with a running balance and totals.
    ''' </summary>
    Public Function BuildStatement(raw As DataTable, basis As Decimal, accountName As String, dateFrom As Date, dateTo As Date) As FinanceAccountStatementResult
        Dim report As New FinanceAccountStatementResult With {
            .AccountName = accountName, .DateFrom = dateFrom.Date, .DateTo = dateTo.Date,
            .Opening = basis, .Rows = New DataTable()}
        For Each columnName In New String() {"التاريخ", "نوع الحركة", "رقم المستند", "البيان", "وارد", "منصرف", "الرصيد", "المستخدم", "ملاحظات"}
            report.Rows.Columns.Add(columnName, If(columnName = "التاريخ", GetType(Date),
                If(New String() {"وارد", "منصرف", "الرصيد"}.Contains(columnName), GetType(Decimal), GetType(String))))
        Next

        ' The sort repeats the SQL ORDER BY, so the running balance does not depend on the order
        ' in which the rows were filled.
        Dim sorted As New DataView(raw) With {
            .Sort = "MovementDate,SortOrder,Source,SourceID,Reference,Description,Incoming,Outgoing"}
        For Each row As DataRowView In sorted
            ' Rows dated before dateFrom only move the opening balance; they get no row of their
            ' own.
            If CDate(row("MovementDate")) < dateFrom.Date Then report.Opening += CDec(row("Incoming")) - CDec(row("Outgoing"))
        Next
        report.Closing = report.Opening
        ' The opening row shows zero amounts, so summing the amount columns gives only the period
        ' totals.
        report.Rows.Rows.Add(dateFrom.Date, "رصيد أول الفترة", "", "رصيد مرحّل قبل بداية الفترة", 0D, 0D, report.Opening, "", "")

        For Each row As DataRowView In sorted
            Dim movementDate = CDate(row("MovementDate"))
            ' The upper bound is the start of the day after dateTo, so movements at any time on
            ' the last day are included. Rows after that bound are not listed, though they still
            ' counted in the basis.
            If movementDate < dateFrom.Date OrElse movementDate >= dateTo.Date.AddDays(1) Then Continue For
            Dim incoming = CDec(row("Incoming"))
            Dim outgoing = CDec(row("Outgoing"))
            report.Incoming += incoming
            report.Outgoing += outgoing
            report.Closing += incoming - outgoing
            report.Rows.Rows.Add(movementDate, row("Source"), row("Reference"),
                                 row("Description"), incoming, outgoing, report.Closing,
                                 row("UserName"), row("Notes"))
        Next
        Return report
    End Function

    ''' <summary>
    ''' Writes the statement to an .xlsx file with a right-to-left sheet, three header lines, the
    ''' rows as a table and a totals line.
    ''' </summary>
    Public Sub ExportFinanceAccountStatement(report As FinanceAccountStatementResult, path As String)
        Using workbook As New ClosedXML.Excel.XLWorkbook()
            Dim ws = workbook.Worksheets.Add("كشف الحساب")
            ws.RightToLeft = True
            ws.Cell(1, 1).Value = "كشف حساب: " & report.AccountName
            ws.Range(1, 1, 1, 9).Merge().Style.Font.SetBold().Font.SetFontSize(16)
            ws.Cell(2, 1).Value = "من " & report.DateFrom.ToString("yyyy/MM/dd") & " إلى " & report.DateTo.ToString("yyyy/MM/dd")
            ws.Range(2, 1, 2, 9).Merge()
            ws.Cell(3, 1).Value = report.Note
            ws.Range(3, 1, 3, 9).Merge().Style.Alignment.WrapText = True
            ws.Row(3).Height = 42
            ' The table header lands on row 5, so the data starts at row 6, the row the formats
            ' below start from.
            ws.Cell(5, 1).InsertTable(report.Rows, "Statement", True)
            ' lastRow is the sheet row of the last data line: for 3 rows (opening plus two
            ' movements), rows 6 to 8.
            Dim lastRow = report.Rows.Rows.Count + 5
            ws.Range(6, 1, lastRow, 1).Style.DateFormat.Format = "yyyy/mm/dd hh:mm"
            ws.Range(6, 5, lastRow, 7).Style.NumberFormat.Format = "#,##0.00;[Red]-#,##0.00"
            ' The totals line is two rows below the table, with the period incoming and outgoing
            ' in columns 5 and 6 and the closing balance in column 7.
            ws.Cell(lastRow + 2, 4).Value = "إجمالي الفترة / رصيد آخر الفترة"
            ws.Cell(lastRow + 2, 5).Value = report.Incoming
            ws.Cell(lastRow + 2, 6).Value = report.Outgoing
            ws.Cell(lastRow + 2, 7).Value = report.Closing
            ws.Range(lastRow + 2, 4, lastRow + 2, 7).Style.Font.Bold = True
            ws.Range(lastRow + 2, 5, lastRow + 2, 7).Style.NumberFormat.Format = "#,##0.00;[Red]-#,##0.00"
            ws.Columns().Width = 22
            ws.Column(4).Width = 55
            ws.Column(9).Width = 55
            ws.SheetView.FreezeRows(5)
            workbook.SaveAs(path)
        End Using
    End Sub
End Module
