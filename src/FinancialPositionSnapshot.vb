' Builds a financial-position statement from three sources: finance accounts by type, the customer
' ledger and the supplier ledger. GetFinancialPositionSnapshot calls one Add routine per source,
' and each routine sorts a balance into assets or liabilities by its sign. Every routine funnels
' through AddLine, which appends a row to the shared Lines table and updates the running totals.
' NetPosition is then derived from those totals on demand.
Imports System.Data.SqlClient

Public Class FinancialPositionSnapshot
    Public Property Lines As DataTable
    Public Property TotalAssets As Decimal
    Public Property TotalLiabilities As Decimal
    Public ReadOnly Property NetPosition As Decimal
        Get
            ' Computed on each read, so it always matches the totals AddLine has accumulated.
            ' Example: assets 1500.25 and liabilities 400 give 1100.25.
            Return Math.Round(TotalAssets - TotalLiabilities, 2)
        End Get
    End Property
End Class

Public Module AccountingFinancialPositionHelper

    Public Function GetFinancialPositionSnapshot(connectionString As String) As FinancialPositionSnapshot
        Dim snapshot As New FinancialPositionSnapshot() With {
            .Lines = CreateFinancialPositionTable()
        }

        ' A blank connection string yields an empty table with zero totals instead of an
        ' exception.
        If String.IsNullOrWhiteSpace(connectionString) Then Return snapshot

        ' The schema step runs before any finance-account read.
        FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString)
        AddFinanceAccountLines(snapshot, connectionString, FinanceAccountType.Safe, "النقدية", "الخزنة")
        AddFinanceAccountLines(snapshot, connectionString, FinanceAccountType.PosPoint, "النقدية", "نقاط البيع")
        AddFinanceAccountLines(snapshot, connectionString, FinanceAccountType.Bank, "النقدية", "البنوك")
        AddFinanceAccountLines(snapshot, connectionString, FinanceAccountType.EWallet, "النقدية", "المحافظ الإلكترونية")
        AddFinanceAccountLines(snapshot, connectionString, FinanceAccountType.CurrencyCash, "النقدية", "العملات الأجنبية (بالتكلفة)")
        AddCustomerBalanceLines(snapshot, connectionString)
        AddSupplierBalanceLines(snapshot, connectionString)
        Return snapshot
    End Function

    ''' <summary>
    ''' SortOrder is filled but never applied here, because rows keep their insertion order.
    ''' Consumers can sort on it: 10 to 30 are asset groups and 60 to 80 are liability groups.
    ''' </summary>
    Private Function CreateFinancialPositionTable() As DataTable
        Dim table As New DataTable()
        table.Columns.Add("SortOrder", GetType(Integer))
        table.Columns.Add("القسم", GetType(String))
        table.Columns.Add("البند", GetType(String))
        table.Columns.Add("الحساب", GetType(String))
        table.Columns.Add("القيمة", GetType(Decimal))
        Return table
    End Function

    Private Sub AddFinanceAccountLines(snapshot As FinancialPositionSnapshot, connectionString As String, accountType As FinanceAccountType, assetGroupName As String, assetItemName As String)
        Dim accounts As DataTable = FinanceAccountHelper.GetFinanceAccountsTable(connectionString, accountType)
        For Each row As DataRow In accounts.Rows
            ' Math.Round defaults to banker's rounding. The zero test that follows therefore only
            ' skips balances that round to 0.00; for example, 0.005 rounds to 0.00 and is dropped.
            Dim balance As Decimal = Math.Round(CDec(Val(row("CurrentBalance"))), 2)
            If Math.Abs(balance) < 0.005D Then Continue For

            ' A null or blank name falls back to the item label, so every line gets an account
            ' caption.
            Dim accountName As String = (If(row("AccountName"), "")).ToString().Trim()
            If accountName = "" Then accountName = assetItemName

            ' A negative finance balance is shown as a positive liability amount rather than a
            ' negative asset.
            If balance >= 0D Then
                AddLine(snapshot, 10, "الأصول", assetGroupName & " - " & assetItemName, accountName, balance)
            Else
                AddLine(snapshot, 60, "الالتزامات", "أرصدة مالية سالبة", accountName, Math.Abs(balance))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Customer balance is Credit minus Debit. A negative sum means the customer owes money and
    ''' becomes an asset. Example: debit 500 and credit 200 give -300, shown as an asset of 300.
    ''' </summary>
    Private Sub AddCustomerBalanceLines(snapshot As FinancialPositionSnapshot, connectionString As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The query trims PartyID on both sides of the join, skips rows with an empty party,
            ' and leaves out rows whose trimmed Label equals the fixed text in the WHERE clause.
            ' HAVING drops parties whose net total is below 0.005 in absolute value.
            Using cmd As New SqlCommand("
SELECT
    LTRIM(RTRIM(ISNULL(lb.PartyID, N''))) AS PartyCode,
    LTRIM(RTRIM(COALESCE(NULLIF(c.Name, N''), NULLIF(lb.Name, N''), NULLIF(lb.PartyID, N''), N''))) AS PartyName,
    CAST(ISNULL(SUM(ISNULL(lb.Credit,0) - ISNULL(lb.Debit,0)),0) AS DECIMAL(18,4)) AS Balance
FROM dbo.LedgerBook lb
LEFT JOIN dbo.Customer c ON LTRIM(RTRIM(ISNULL(c.CustomerID, N''))) = LTRIM(RTRIM(ISNULL(lb.PartyID, N'')))
WHERE LTRIM(RTRIM(ISNULL(lb.PartyID, N''))) <> N''
  AND LTRIM(RTRIM(ISNULL(lb.Label, N''))) <> N'فاتورة مشتريات'
GROUP BY
    LTRIM(RTRIM(ISNULL(lb.PartyID, N''))),
    LTRIM(RTRIM(COALESCE(NULLIF(c.Name, N''), NULLIF(lb.Name, N''), NULLIF(lb.PartyID, N''), N'')))
HAVING ABS(ISNULL(SUM(ISNULL(lb.Credit,0) - ISNULL(lb.Debit,0)),0)) >= 0.005
ORDER BY PartyName, PartyCode", cn)
                Using rdr As SqlDataReader = cmd.ExecuteReader()
                    While rdr.Read()
                        Dim partyCode As String = If(rdr.IsDBNull(0), "", rdr.GetString(0).Trim())
                        Dim partyName As String = If(rdr.IsDBNull(1), "", rdr.GetString(1).Trim())
                        ' SQL returns four decimals and this line rounds to two. A total such as
                        ' 0.0049 never arrives, and anything that rounds to zero matches neither
                        ' branch.
                        Dim balance As Decimal = If(rdr.IsDBNull(2), 0D, Math.Round(Convert.ToDecimal(rdr.GetValue(2)), 2))
                        Dim accountName As String = BuildPartyDisplayName(partyCode, partyName)

                        If balance < 0D Then
                            AddLine(snapshot, 20, "الأصول", "مديونيات العملاء", accountName, Math.Abs(balance))
                        ElseIf balance > 0D Then
                            AddLine(snapshot, 70, "الالتزامات", "أرصدة عملاء دائنة", accountName, balance)
                        End If
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Uses the same Credit minus Debit rule but the opposite reading. A positive balance is owed
    ''' to the supplier, a liability; a negative one is an advance paid to the supplier, an asset.
    ''' </summary>
    Private Sub AddSupplierBalanceLines(snapshot As FinancialPositionSnapshot, connectionString As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT
    LTRIM(RTRIM(ISNULL(lb.PartyID, N''))) AS PartyCode,
    LTRIM(RTRIM(COALESCE(NULLIF(s.Name, N''), NULLIF(lb.Name, N''), NULLIF(lb.PartyID, N''), N''))) AS PartyName,
    CAST(ISNULL(SUM(ISNULL(lb.Credit,0) - ISNULL(lb.Debit,0)),0) AS DECIMAL(18,4)) AS Balance
FROM dbo.SupplierLedgerBook lb
LEFT JOIN dbo.Supplier s ON LTRIM(RTRIM(ISNULL(s.SupplierID, N''))) = LTRIM(RTRIM(ISNULL(lb.PartyID, N'')))
WHERE LTRIM(RTRIM(ISNULL(lb.PartyID, N''))) <> N''
GROUP BY
    LTRIM(RTRIM(ISNULL(lb.PartyID, N''))),
    LTRIM(RTRIM(COALESCE(NULLIF(s.Name, N''), NULLIF(lb.Name, N''), NULLIF(lb.PartyID, N''), N'')))
HAVING ABS(ISNULL(SUM(ISNULL(lb.Credit,0) - ISNULL(lb.Debit,0)),0)) >= 0.005
ORDER BY PartyName, PartyCode", cn)
                Using rdr As SqlDataReader = cmd.ExecuteReader()
                    While rdr.Read()
                        Dim partyCode As String = If(rdr.IsDBNull(0), "", rdr.GetString(0).Trim())
                        Dim partyName As String = If(rdr.IsDBNull(1), "", rdr.GetString(1).Trim())
                        Dim balance As Decimal = If(rdr.IsDBNull(2), 0D, Math.Round(Convert.ToDecimal(rdr.GetValue(2)), 2))
                        Dim accountName As String = BuildPartyDisplayName(partyCode, partyName)

                        If balance > 0D Then
                            AddLine(snapshot, 80, "الالتزامات", "مستحقات الموردين", accountName, balance)
                        ElseIf balance < 0D Then
                            AddLine(snapshot, 30, "الأصول", "سلف الموردين", accountName, Math.Abs(balance))
                        End If
                    End While
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Gives "code - name" when both parts are present, otherwise whichever part is non-empty.
    ''' Example: "C01" and "Ali" give "C01 - Ali"; an empty code with "Ali" gives "Ali".
    ''' </summary>
    Private Function BuildPartyDisplayName(partyCode As String, partyName As String) As String
        partyCode = If(partyCode, "").Trim()
        partyName = If(partyName, "").Trim()
        If partyCode <> "" AndAlso partyName <> "" Then Return partyCode & " - " & partyName
        If partyName <> "" Then Return partyName
        Return partyCode
    End Function

    Private Sub AddLine(snapshot As FinancialPositionSnapshot, sortOrder As Integer, sectionName As String, itemName As String, accountName As String, amount As Decimal)
        ' Callers pass absolute values, so this guard drops only amounts that round to zero or
        ' below.
        amount = Math.Round(amount, 2)
        If amount <= 0D Then Exit Sub

        Dim row As DataRow = snapshot.Lines.NewRow()
        row("SortOrder") = sortOrder
        row("القسم") = sectionName
        row("البند") = itemName
        row("الحساب") = accountName
        row("القيمة") = amount
        snapshot.Lines.Rows.Add(row)

        ' Only the two section labels used by the callers feed the totals. A row with any other
        ' section name still goes into the table but is counted in neither total.
        If sectionName = "الأصول" Then
            snapshot.TotalAssets += amount
        ElseIf sectionName = "الالتزامات" Then
            snapshot.TotalLiabilities += amount
        End If
    End Sub

End Module
