' Supplies the suspended sales invoices form with its payment-method and delivery-employee filter
' lists, with SQL fragments that adapt to whichever columns the database actually has, and with
' the payment data needed to finalize an invoice. Most fragment builders call TableHasColumn,
' which opens a new connection for each probe, and pick richer or plainer SQL depending on the
' answer. Payment method codes run from 1 to 8, where 8 means the parts use different methods and
' any code outside that range is treated as 1. PromptForFinalizePaymentParts ties the payment
' helpers together: it loads the invoice totals and stored payment rows, shows the save dialog,
' works out the final method code and fills in default finance accounts.
Imports System.Data.SqlClient

Partial Public Class frmSuspendedSalesInvoices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Fills the payment filter with a fixed list. The first entry has a Nothing code and means no
    ''' filter, and codes 1 to 8 use the same numbering as GetPaymentMethodText and
    ''' NormalizePaymentMethodCodeValue.
    ''' </summary>
    Private Sub BindPaymentMethodFilter()
        ' The flag stays raised for the whole rebind and is lowered only at the end.
        _isFilterLoading = True
        Dim paymentOptions As New List(Of PaymentMethodOption) From {
            New PaymentMethodOption() With {.Code = Nothing, .Text = "كل طرق السداد"},
            New PaymentMethodOption() With {.Code = 1, .Text = "نقدي"},
            New PaymentMethodOption() With {.Code = 2, .Text = "توصيل منزلي"},
            New PaymentMethodOption() With {.Code = 3, .Text = "فيزا"},
            New PaymentMethodOption() With {.Code = 4, .Text = "أجل"},
            New PaymentMethodOption() With {.Code = 5, .Text = "تعاقد"},
            New PaymentMethodOption() With {.Code = 6, .Text = "انستاباي"},
            New PaymentMethodOption() With {.Code = 7, .Text = "محفظة"},
            New PaymentMethodOption() With {.Code = 8, .Text = "مختلط"}
        }

        cmbPaymentMethodFilter.DisplayMember = "Text"
        cmbPaymentMethodFilter.ValueMember = "Code"
        ' Clearing DataSource first drops any earlier binding, so calling this again rebinds from
        ' scratch.
        cmbPaymentMethodFilter.DataSource = Nothing
        cmbPaymentMethodFilter.DataSource = paymentOptions
        _isFilterLoading = False
    End Sub

    ''' <summary>
    ''' The first entry has a Nothing LinkId and stands for all employees. The other entries come
    ''' from the helper's table, and rows whose EmployeeID is 0 or less are skipped. If loading
    ''' fails, the error is shown and the combo is still bound with whatever entries were collected
    ''' before the failure.
    ''' </summary>
    Private Sub BindDeliveryEmployeeFilter()
        _isFilterLoading = True
        Dim deliveryOptions As New List(Of DeliveryEmployeeFilterOption) From {
            New DeliveryEmployeeFilterOption() With {.LinkId = Nothing, .Text = "الكل"}
        }

        Try
            Dim dt As DataTable = EmployeeHelper.GetDeliveryEmployeeSelectionTable(cs, False, True)
            For Each dr As DataRow In dt.Rows
                Dim employeeId As Integer = CInt(Val(dr("EmployeeID")))
                Dim salesmanLinkId As Integer = CInt(Val(dr("LegacySalesmanLinkID")))
                If employeeId <= 0 Then Continue For

                ' A legacy link of 12 gives LinkId 12, while a link of 0 or below gives Nothing.
                ' Such an employee then has the same LinkId as the all entry but can still be told
                ' apart by EmployeeId.
                deliveryOptions.Add(New DeliveryEmployeeFilterOption() With {
                    .LinkId = If(salesmanLinkId > 0, CType(salesmanLinkId, Integer?), Nothing),
                    .EmployeeId = employeeId,
                    .Text = Convert.ToString(dr("DisplayText")).Trim()
                })
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        cmbDeliveryEmployeeFilter.DisplayMember = "Text"
        ' SelectedValue is Nothing both for the all entry and for employees without a legacy link,
        ' so GetSelectedDeliveryEmployeeFilterOption reads SelectedItem instead.
        cmbDeliveryEmployeeFilter.ValueMember = "LinkId"
        cmbDeliveryEmployeeFilter.DataSource = Nothing
        cmbDeliveryEmployeeFilter.DataSource = deliveryOptions
        _isFilterLoading = False
    End Sub

    ''' <summary>
    ''' Matches on table and column name only, without a schema filter. Any exception, including a
    ''' failed connection, returns False, so callers fall back to their plainest SQL.
    ''' </summary>
    Private Function TableHasColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
        Try
            Using cn As New SqlClient.SqlConnection(cs)
                cn.Open()
                Using cm As New SqlClient.SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@t AND COLUMN_NAME=@c", cn)
                    cm.Parameters.AddWithValue("@t", tableName)
                    cm.Parameters.AddWithValue("@c", columnName)
                    Return Val(cm.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Function GetSelectedWarehouseIdFilter() As Integer?
        Return WarehouseHelper.GetSelectedWarehouseId(cmbWarehouseFilter)
    End Function

    ''' <summary>
    ''' Returns Nothing both when nothing is selected and when the all entry is selected.
    ''' </summary>
    Private Function GetSelectedPaymentMethodCodeFilter() As Integer?
        Dim paymentOption = TryCast(cmbPaymentMethodFilter.SelectedItem, PaymentMethodOption)
        If paymentOption Is Nothing Then Return Nothing
        Return paymentOption.Code
    End Function

    Private Function GetSelectedDeliveryEmployeeFilterOption() As DeliveryEmployeeFilterOption
        If cmbDeliveryEmployeeFilter Is Nothing Then Return Nothing
        Return TryCast(cmbDeliveryEmployeeFilter.SelectedItem, DeliveryEmployeeFilterOption)
    End Function

    ''' <summary>
    ''' Selects the first entry whose code equals the argument. If nothing matches, it selects index
    ''' 0, the all entry. An empty or missing combo is left untouched.
    ''' </summary>
    Private Sub SelectPaymentMethodFilter(ByVal paymentMethodCode As Integer?)
        If cmbPaymentMethodFilter Is Nothing OrElse cmbPaymentMethodFilter.Items.Count = 0 Then Return

        For i As Integer = 0 To cmbPaymentMethodFilter.Items.Count - 1
            Dim paymentOption = TryCast(cmbPaymentMethodFilter.Items(i), PaymentMethodOption)
            ' Nullable Equals treats a Nothing argument as equal to an entry without a value, so
            ' passing Nothing selects the all entry. Passing 3 selects the entry at index 3.
            If paymentOption IsNot Nothing AndAlso paymentOption.Code.Equals(paymentMethodCode) Then
                cmbPaymentMethodFilter.SelectedIndex = i
                Exit Sub
            End If
        Next

        cmbPaymentMethodFilter.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Columns are tried in a fixed order: IPo_ID, then IP_ID, then ProductID with InvoiceID, and
    ''' finally InvoiceID alone. The result is qualified with the table name, so the caller's query
    ''' must use Invoice_Product without an alias.
    ''' </summary>
    Private Function GetInvoiceProductOrderByExpression() As String
        If TableHasColumn("Invoice_Product", "IPo_ID") Then
            Return "Invoice_Product.IPo_ID"
        End If

        If TableHasColumn("Invoice_Product", "IP_ID") Then
            Return "Invoice_Product.IP_ID"
        End If

        If TableHasColumn("Invoice_Product", "ProductID") Then
            Return "Invoice_Product.ProductID, Invoice_Product.InvoiceID"
        End If

        Return "Invoice_Product.InvoiceID"
    End Function

    ''' <summary>
    ''' Unlike the ordering expression, the result is not qualified with the table name. It is an
    ''' empty string when neither ID column exists, and callers must handle that case.
    ''' </summary>
    Private Function GetInvoiceProductLineIdColumn() As String
        If TableHasColumn("Invoice_Product", "IPo_ID") Then
            Return "IPo_ID"
        End If

        If TableHasColumn("Invoice_Product", "IP_ID") Then
            Return "IP_ID"
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Returns unqualified column names, which are used to order the payment subqueries and
    ''' LoadStoredInvoicePaymentParts.
    ''' </summary>
    Private Function GetInvoicePaymentOrderByExpression() As String
        If TableHasColumn("Invoice_Payment", "IP_ID") Then
            Return "IP_ID"
        End If

        If TableHasColumn("Invoice_Payment", "PaymentDate") Then
            Return "PaymentDate"
        End If

        Return "InvoiceID"
    End Function

    ''' <summary>
    ''' Builds a method-code expression in three tiers: the invoice's own column, then the first
    ''' payment row's code column, then the first payment row's PaymentMode text mapped to a code.
    ''' The alias must name a row that has Inv_ID, and an invoice with no payment rows yields 1
    ''' through the outer ISNULL.
    ''' </summary>
    Private Function GetInvoicePaymentMethodSqlExpression(ByVal invoiceAlias As String) As String
        If TableHasColumn("InvoiceInfo", "PaymentMethodCode") Then
            Return "ISNULL(" & invoiceAlias & ".PaymentMethodCode,1)"
        End If

        Dim paymentOrderBy = GetInvoicePaymentOrderByExpression()
        If TableHasColumn("Invoice_Payment", "PaymentMethodCode") Then
            ' Only the first payment row counts. With rows ordered by IP_ID that carry codes 3 and
            ' then 6, the invoice reads as 3 here and never as 8.
            Return "ISNULL((SELECT TOP 1 ISNULL(Invoice_Payment.PaymentMethodCode,1) FROM dbo.Invoice_Payment WHERE Invoice_Payment.InvoiceID=" & invoiceAlias & ".Inv_ID ORDER BY " & paymentOrderBy & "),1)"
        End If

        ' The mapping trims the text, and any text it does not recognise, including blank text,
        ' becomes 1. It never produces 8, and it follows the same grouping as
        ' MapPaymentModeNameToCode.
        Return "ISNULL((SELECT TOP 1 CASE WHEN LTRIM(RTRIM(ISNULL(Invoice_Payment.PaymentMode,N''))) IN (N'نقدا', N'نقدي', N'نقدى') THEN 1 WHEN LTRIM(RTRIM(ISNULL(Invoice_Payment.PaymentMode,N''))) IN (N'توصيل منزلى', N'توصيل منزلي') THEN 2 WHEN LTRIM(RTRIM(ISNULL(Invoice_Payment.PaymentMode,N''))) IN (N'فيزا', N'فيزا كارت', N'بطاقة إئتمان') THEN 3 WHEN LTRIM(RTRIM(ISNULL(Invoice_Payment.PaymentMode,N''))) = N'أجل' THEN 4 WHEN LTRIM(RTRIM(ISNULL(Invoice_Payment.PaymentMode,N''))) = N'تعاقد' THEN 5 WHEN LTRIM(RTRIM(ISNULL(Invoice_Payment.PaymentMode,N''))) IN (N'انستاباي', N'انستاباى') THEN 6 WHEN LTRIM(RTRIM(ISNULL(Invoice_Payment.PaymentMode,N''))) IN (N'محفظة', N'محفظة ') THEN 7 ELSE 1 END FROM dbo.Invoice_Payment WHERE Invoice_Payment.InvoiceID=" & invoiceAlias & ".Inv_ID ORDER BY " & paymentOrderBy & "),1)"
    End Function

    ''' <summary>
    ''' Returns a single space when InvoiceInfo has no SalesmanID column, which keeps string
    ''' concatenation valid. When the Employee columns exist, a negative SalesmanID joins the
    ''' employee whose ID is its absolute value, a positive one joins Salesman, and 0 joins neither.
    ''' For example, -15 joins Employee 15.
    ''' </summary>
    Private Function GetInvoiceSalesmanJoinClause(ByVal invoiceAlias As String) As String
        If Not TableHasColumn("InvoiceInfo", "SalesmanID") Then
            Return " "
        End If

        If TableHasColumn("Employee", "EmployeeID") AndAlso TableHasColumn("Employee", "EmployeeCode") AndAlso TableHasColumn("Employee", "FullName") Then
            ' The alias DeliveryEmployee created here is what the code and name expressions
            ' reference. Those expressions name InvoiceInfo directly, so they line up with this
            ' join only when the alias passed in is InvoiceInfo.
            Return " LEFT OUTER JOIN dbo.Employee DeliveryEmployee ON " & invoiceAlias & ".SalesmanID < 0 " &
                   "AND DeliveryEmployee.EmployeeID = ABS(" & invoiceAlias & ".SalesmanID) " &
                   " LEFT OUTER JOIN dbo.Salesman ON " & invoiceAlias & ".SalesmanID > 0 AND Salesman.SM_ID = " & invoiceAlias & ".SalesmanID "
        End If

        Return " LEFT OUTER JOIN dbo.Salesman ON Salesman.SM_ID = " & invoiceAlias & ".SalesmanID "
    End Function

    ''' <summary>
    ''' Returns the literal 0 when the column is missing, so the select list stays valid.
    ''' </summary>
    Private Function GetInvoiceSalesmanIdSqlExpression() As String
        If Not TableHasColumn("InvoiceInfo", "SalesmanID") Then
            Return "0"
        End If

        Return "ISNULL(InvoiceInfo.SalesmanID,0)"
    End Function

    ''' <summary>
    ''' Uses the same column checks as GetInvoiceSalesmanJoinClause, so the DeliveryEmployee alias
    ''' is referenced exactly when that join created it. Both must be used in the same query.
    ''' </summary>
    Private Function GetInvoiceSalesmanCodeSqlExpression() As String
        If Not TableHasColumn("InvoiceInfo", "SalesmanID") Then
            Return "N''"
        End If

        If TableHasColumn("Employee", "EmployeeID") AndAlso TableHasColumn("Employee", "EmployeeCode") AndAlso TableHasColumn("Employee", "FullName") Then
            Return "CASE WHEN ISNULL(InvoiceInfo.SalesmanID,0) < 0 THEN RTRIM(ISNULL(DeliveryEmployee.EmployeeCode,'')) ELSE RTRIM(ISNULL(Salesman.Salesman_ID,'')) END"
        End If

        Return "RTRIM(ISNULL(Salesman.Salesman_ID,''))"
    End Function

    ''' <summary>
    ''' Follows the same branching as the code expression: employee FullName for negative IDs,
    ''' Salesman Name otherwise, and an empty string when the column is absent.
    ''' </summary>
    Private Function GetInvoiceSalesmanNameSqlExpression() As String
        If Not TableHasColumn("InvoiceInfo", "SalesmanID") Then
            Return "N''"
        End If

        If TableHasColumn("Employee", "EmployeeID") AndAlso TableHasColumn("Employee", "EmployeeCode") AndAlso TableHasColumn("Employee", "FullName") Then
            Return "CASE WHEN ISNULL(InvoiceInfo.SalesmanID,0) < 0 THEN RTRIM(ISNULL(DeliveryEmployee.FullName,'')) ELSE RTRIM(ISNULL(Salesman.Name,'')) END"
        End If

        Return "RTRIM(ISNULL(Salesman.Name,''))"
    End Function

    ''' <summary>
    ''' The column name comes from the DeliverySuspendedColumnName member, so whether the flag is
    ''' used depends entirely on the live schema.
    ''' </summary>
    Private Function UseDeliverySuspendedFlag() As Boolean
        Return TableHasColumn("InvoiceInfo", DeliverySuspendedColumnName)
    End Function

    ''' <summary>
    ''' A NULL status reads as InvoiceStatusCompleted, and any exception also returns that completed
    ''' status.
    ''' </summary>
    Private Function GetInvoiceStatusCode(ByVal invoiceId As Integer) As Integer
        Try
            Using cn As New SqlClient.SqlConnection(cs)
                cn.Open()
                Using cm As New SqlClient.SqlCommand("SELECT TOP 1 ISNULL(InvoiceStatus,@CompletedStatus) FROM dbo.InvoiceInfo WHERE Inv_ID=@InvID", cn)
                    cm.Parameters.AddWithValue("@InvID", invoiceId)
                    cm.Parameters.AddWithValue("@CompletedStatus", InvoiceStatusCompleted)
                    Return CInt(Val(cm.ExecuteScalar()))
                End Using
            End Using
        Catch
            Return InvoiceStatusCompleted
        End Try
    End Function

    ''' <summary>
    ''' Codes 2 to 8 have their own labels. Every other value, including 1, 0 and out-of-range
    ''' codes, gets the code-1 label.
    ''' </summary>
    Private Function GetPaymentMethodText(ByVal paymentMethodCode As Integer) As String
        Select Case paymentMethodCode
            Case 2
                Return "توصيل منزلي"
            Case 3
                Return "فيزا"
            Case 4
                Return "أجل"
            Case 5
                Return "تعاقد"
            Case 6
                Return "انستاباي"
            Case 7
                Return "محفظة"
            Case 8
                Return "مختلط"
            Case Else
                Return "نقدي"
        End Select
    End Function

    ''' <summary>
    ''' For example, 0 becomes 1, 9 becomes 1 and 5 stays 5.
    ''' </summary>
    Private Function NormalizePaymentMethodCodeValue(ByVal paymentMethodCode As Integer) As Integer
        If paymentMethodCode < 1 OrElse paymentMethodCode > 8 Then
            Return 1
        End If

        Return paymentMethodCode
    End Function

    ''' <summary>
    ''' Null source entries are skipped and each remaining part is added through Clone. A Nothing
    ''' source gives an empty list rather than Nothing.
    ''' </summary>
    Private Function ClonePaymentParts(ByVal source As IEnumerable(Of InvoicePaymentPartInfo)) As List(Of InvoicePaymentPartInfo)
        Dim result As New List(Of InvoicePaymentPartInfo)()
        If source Is Nothing Then Return result

        For Each paymentPart In source
            If paymentPart Is Nothing Then Continue For
            result.Add(paymentPart.Clone())
        Next

        Return result
    End Function

    ''' <summary>
    ''' The name must not be Nothing because Trim is called on it. LoadStoredInvoicePaymentParts
    ''' passes it through Convert.ToString, which turns DBNull into an empty string. Unrecognised or
    ''' blank names map to 1, and no name maps to 8.
    ''' </summary>
    Private Function MapPaymentModeNameToCode(ByVal paymentModeName As String) As Integer
        Select Case paymentModeName.Trim()
            Case "توصيل منزلي", "توصيل منزلى"
                Return 2
            Case "فيزا", "فيزا كارت", "بطاقة إئتمان"
                Return 3
            Case "أجل"
                Return 4
            Case "تعاقد"
                Return 5
            Case "انستاباي", "انستاباى"
                Return 6
            Case "محفظة"
                Return 7
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' Parts that are null or whose amount is within 0.0001 of zero are ignored, and the first
    ''' remaining part sets the code. Any later part with a different code returns 8 at once. For
    ''' example, parts (1, 50), (3, 0) and (1, 20) give 1, while (1, 50) and (3, 30) give 8. If no
    ''' parts remain, the normalized fallback is returned.
    ''' </summary>
    Private Function ResolvePaymentMethodCodeFromParts(ByVal paymentParts As IEnumerable(Of InvoicePaymentPartInfo), Optional ByVal fallbackCode As Integer = 1) As Integer
        Dim resolvedCode As Integer = NormalizePaymentMethodCodeValue(fallbackCode)
        Dim activeCode As Integer = 0

        If paymentParts IsNot Nothing Then
            For Each paymentPart In paymentParts
                If paymentPart Is Nothing OrElse Math.Abs(paymentPart.Amount) <= 0.0001D Then Continue For

                ' Because codes are normalized before comparison, codes 1 and 9 count as the same
                ' method.
                Dim partCode As Integer = NormalizePaymentMethodCodeValue(paymentPart.PaymentMethodCode)
                If activeCode = 0 Then
                    activeCode = partCode
                ElseIf activeCode <> partCode Then
                    Return 8
                End If
            Next
        End If

        If activeCode > 0 Then
            Return activeCode
        End If

        Return resolvedCode
    End Function

    ''' <summary>
    ''' Joins a label and amount for each non-zero part with a plus sign. Format 0.## drops trailing
    ''' zeros, so amounts 50.00 and 30.50 appear as 50 and 30.5. Returns an empty string when there
    ''' is no list or every part is zero.
    ''' </summary>
    Private Function BuildMixedPaymentSummary(ByVal paymentParts As IEnumerable(Of InvoicePaymentPartInfo)) As String
        Dim lines As New List(Of String)()
        If paymentParts Is Nothing Then Return ""

        For Each paymentPart In paymentParts
            If paymentPart Is Nothing OrElse Math.Abs(paymentPart.Amount) <= 0.0001D Then Continue For
            lines.Add(GetPaymentMethodText(paymentPart.PaymentMethodCode) & " " & Format(paymentPart.Amount, "0.##"))
        Next

        Return String.Join(" + ", lines.ToArray())
    End Function

    ''' <summary>
    ''' Changes the part in place, and only when it has no finance account yet, meaning an ID of 0
    ''' or less. Code 3 takes the default bank as account type 2, codes 6 and 7 take the preferred
    ''' e-wallet account for that code, and every other code is left alone.
    ''' </summary>
    Private Sub EnsureDefaultFinanceAccount(ByVal paymentPart As InvoicePaymentPartInfo)
        If paymentPart Is Nothing OrElse paymentPart.FinanceAccountID > 0 Then Exit Sub

        Dim normalizedCode As Integer = NormalizePaymentMethodCodeValue(paymentPart.PaymentMethodCode)
        If normalizedCode = 3 Then
            Dim defaultBankId As Integer = AppRuntimeSettings.GetDefaultBankId()
            If defaultBankId > 0 Then
                paymentPart.FinanceAccountID = defaultBankId
                paymentPart.FinanceAccountType = 2
                paymentPart.FinanceAccountName = FinanceAccountHelper.GetFinanceAccountName(cs, defaultBankId)
            End If
            ' Code 3 always stops here, even when no default bank is set, so the e-wallet lookup
            ' is never tried for it.
            Exit Sub
        End If

        If normalizedCode = 6 OrElse normalizedCode = 7 Then
            Dim preferredAccount = FinanceAccountHelper.GetPreferredEWalletAccountForPayment(cs, normalizedCode)
            If preferredAccount Is Nothing Then Exit Sub

            paymentPart.FinanceAccountID = preferredAccount.AccountID
            paymentPart.FinanceAccountType = preferredAccount.AccountType
            paymentPart.FinanceAccountName = If(preferredAccount.AccountName, "").Trim()
        End If
    End Sub

    ''' <summary>
    ''' Reads every payment row of the invoice in the chosen order. Each optional column is replaced
    ''' by a constant when it is absent, so the same SELECT works on plainer schemas. Returns an
    ''' empty list for IDs of 0 or less or when there are no rows, and database errors are not
    ''' caught here.
    ''' </summary>
    Private Function LoadStoredInvoicePaymentParts(ByVal invoiceId As Integer) As List(Of InvoicePaymentPartInfo)
        Dim result As New List(Of InvoicePaymentPartInfo)()
        If invoiceId <= 0 Then Return result

        Dim paymentOrderBy As String = GetInvoicePaymentOrderByExpression()
        Dim hasPaymentMethodCode As Boolean = TableHasColumn("Invoice_Payment", "PaymentMethodCode")
        Dim financeAccountIdExpression As String = If(TableHasColumn("Invoice_Payment", "FinanceAccountID"), "ISNULL(FinanceAccountID,0)", "0")
        Dim financeAccountTypeExpression As String = If(TableHasColumn("Invoice_Payment", "FinanceAccountType"), "ISNULL(FinanceAccountType,0)", "0")
        Dim financeAccountNameExpression As String = If(TableHasColumn("Invoice_Payment", "FinanceAccountName"), "RTRIM(ISNULL(FinanceAccountName,N''))", "N''")
        Dim paymentReferenceExpression As String = If(TableHasColumn("Invoice_Payment", "PaymentReference"), "RTRIM(ISNULL(PaymentReference,N''))", "N''")
        Dim paymentNotesExpression As String = If(TableHasColumn("Invoice_Payment", "PaymentNotes"), "RTRIM(ISNULL(PaymentNotes,N''))", "N''")

        Dim query As String = "SELECT ISNULL(TotalPaid,0) AS TotalPaid, " &
            If(hasPaymentMethodCode, "ISNULL(PaymentMethodCode,1)", "1") & " AS PaymentMethodCode, " &
            "RTRIM(ISNULL(PaymentMode,N'')) AS PaymentMode, " &
            financeAccountIdExpression & " AS FinanceAccountID, " &
            financeAccountTypeExpression & " AS FinanceAccountType, " &
            financeAccountNameExpression & " AS FinanceAccountName, " &
            paymentReferenceExpression & " AS PaymentReference, " &
            paymentNotesExpression & " AS PaymentNotes " &
            "FROM dbo.Invoice_Payment WHERE InvoiceID=@InvID ORDER BY " & paymentOrderBy

        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            Using cm As New SqlClient.SqlCommand(query, cn)
                cm.Parameters.AddWithValue("@InvID", invoiceId)
                Using rd = cm.ExecuteReader()
                    While rd.Read()
                        ' Uses the stored method code when that column exists and otherwise maps
                        ' the PaymentMode text to a code.
                        Dim resolvedMethodCode As Integer = If(hasPaymentMethodCode,
                                                              CInt(Val(rd("PaymentMethodCode"))),
                                                              MapPaymentModeNameToCode(Convert.ToString(rd("PaymentMode"))))

                        result.Add(New InvoicePaymentPartInfo() With {
                            .PaymentMethodCode = NormalizePaymentMethodCodeValue(resolvedMethodCode),
                            .Amount = Math.Round(CDec(Val(rd("TotalPaid"))), 2),
                            .FinanceAccountID = CInt(Val(rd("FinanceAccountID"))),
                            .FinanceAccountType = CInt(Val(rd("FinanceAccountType"))),
                            .FinanceAccountName = Convert.ToString(rd("FinanceAccountName")).Trim(),
                            .PaymentReference = Convert.ToString(rd("PaymentReference")).Trim(),
                            .PaymentNotes = Convert.ToString(rd("PaymentNotes")).Trim()
                        })
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Creates one part that carries the whole paid total and no finance account. It is used when
    ''' there are no stored rows or when the dialog returns no parts.
    ''' </summary>
    Private Function BuildFallbackSinglePaymentParts(ByVal totalPaid As Decimal, ByVal paymentMethodCode As Integer) As List(Of InvoicePaymentPartInfo)
        Return New List(Of InvoicePaymentPartInfo) From {
            New InvoicePaymentPartInfo() With {
                .PaymentMethodCode = NormalizePaymentMethodCodeValue(paymentMethodCode),
                .Amount = Math.Round(totalPaid, 2)
            }
        }
    End Function

    ''' <summary>
    ''' The outputs are reset to 0, 0 and 1 first, so a False result still leaves defaults. False is
    ''' returned for IDs of 0 or less or when the invoice row is missing, and SQL errors are not
    ''' caught. The alias InvoiceInfo matches the table named in FROM.
    ''' </summary>
    Private Function TryGetInvoicePaymentContext(ByVal invoiceId As Integer, ByRef totalPaid As Decimal, ByRef balance As Decimal, ByRef paymentMethodCode As Integer) As Boolean
        totalPaid = 0D
        balance = 0D
        paymentMethodCode = 1
        If invoiceId <= 0 Then Return False

        Dim paymentMethodExpression As String = GetInvoicePaymentMethodSqlExpression("InvoiceInfo")
        Dim query As String = "SELECT TOP 1 ISNULL(TotalPaid,0), ISNULL(Balance,0), " & paymentMethodExpression &
                              " FROM dbo.InvoiceInfo WHERE Inv_ID=@InvID"

        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            Using cm As New SqlClient.SqlCommand(query, cn)
                cm.Parameters.AddWithValue("@InvID", invoiceId)
                Using rd = cm.ExecuteReader()
                    If Not rd.Read() Then Return False
                    totalPaid = Math.Round(CDec(Val(rd.GetValue(0))), 2)
                    balance = Math.Round(CDec(Val(rd.GetValue(1))), 2)
                    paymentMethodCode = NormalizePaymentMethodCodeValue(CInt(Val(rd.GetValue(2))))
                    Return True
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Every output is reset before any work, and a True result means the dialog was confirmed. The
    ''' salesman outputs are passed to LoadInvoiceDeliverySalesmanInfo before the dialog opens, so
    ''' after a cancel they hold whatever that call left in them.
    ''' </summary>
    Private Function PromptForFinalizePaymentParts(ByVal invoiceId As Integer,
                                                    ByRef paymentParts As List(Of InvoicePaymentPartInfo),
                                                    ByRef paymentMethodCode As Integer,
                                                    ByRef deliverySalesmanId As Integer,
                                                    ByRef deliverySalesmanCode As String,
                                                    ByRef deliverySalesmanName As String,
                                                    ByRef printReceiptAfterSave As Boolean) As Boolean
        paymentParts = Nothing
        paymentMethodCode = 1
        deliverySalesmanId = 0
        deliverySalesmanCode = ""
        deliverySalesmanName = ""
        printReceiptAfterSave = False

        Dim totalPaid As Decimal = 0D
        Dim balance As Decimal = 0D
        ' The starting value of 0 is overwritten by TryGetInvoicePaymentContext, which always
        ' normalizes it into the range 1 to 8.
        Dim currentPaymentMethodCode As Integer = 0
        If Not TryGetInvoicePaymentContext(invoiceId, totalPaid, balance, currentPaymentMethodCode) Then
            MessageBox.Show("تعذر تحميل بيانات السداد الخاصة بالفاتورة المحددة.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim initialPaymentParts As List(Of InvoicePaymentPartInfo) = LoadStoredInvoicePaymentParts(invoiceId)
        ' Invoices with no stored payment rows are shown as a single part carrying the whole paid
        ' total.
        If initialPaymentParts.Count = 0 Then
            initialPaymentParts = BuildFallbackSinglePaymentParts(totalPaid, currentPaymentMethodCode)
        End If

        Dim resolvedPaymentMethodCode As Integer = ResolvePaymentMethodCodeFromParts(initialPaymentParts, currentPaymentMethodCode)
        Dim resolvedPaymentMethodText As String = GetPaymentMethodText(resolvedPaymentMethodCode)
        ' For mixed payments, the dialog's label also lists each method with its amount.
        If resolvedPaymentMethodCode = 8 Then
            Dim paymentSummary As String = BuildMixedPaymentSummary(initialPaymentParts)
            If paymentSummary <> "" Then
                resolvedPaymentMethodText = resolvedPaymentMethodText & " - " & paymentSummary
            End If
        End If

        LoadInvoiceDeliverySalesmanInfo(invoiceId, deliverySalesmanId, deliverySalesmanCode, deliverySalesmanName)

        Using saveDialog As New frmSuspendedPaymentSaveDialog(resolvedPaymentMethodCode,
                                                             resolvedPaymentMethodText,
                                                             totalPaid,
                                                             balance,
                                                             initialPaymentParts,
                                                             deliverySalesmanId,
                                                             False)
            If saveDialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                Return False
            End If

            ' Builds a new list from the dialog's parts and drops any null entries.
            paymentParts = ClonePaymentParts(saveDialog.SelectedPaymentParts)
            deliverySalesmanId = saveDialog.SelectedDeliverySalesmanId
            deliverySalesmanCode = saveDialog.SelectedDeliverySalesmanCode
            deliverySalesmanName = saveDialog.SelectedDeliverySalesmanName
            printReceiptAfterSave = saveDialog.PrintReceiptAfterSave
        End Using

        ' An empty selection falls back to a single part with the full paid total and the
        ' invoice's current method.
        If paymentParts Is Nothing OrElse paymentParts.Count = 0 Then
            paymentParts = BuildFallbackSinglePaymentParts(totalPaid, currentPaymentMethodCode)
        End If
        ' The final code is worked out from the parts actually chosen, and becomes 8 when they use
        ' different methods.
        paymentMethodCode = ResolvePaymentMethodCodeFromParts(paymentParts, currentPaymentMethodCode)

        ' Runs after the dialog, so parts still without a finance account get the default bank or
        ' e-wallet account just before returning.
        For Each paymentPart In paymentParts
            EnsureDefaultFinanceAccount(paymentPart)
        Next

        Return True
    End Function

End Class
