' Settles a sale whose invoice stays in Egyptian pounds while the customer pays, wholly or partly,
' in foreign currencies. BuildCurrencySalePlan turns the tendered amounts into per-currency parts,
' change and exchange without touching the database. AssignCurrencyDrawers then fills each part's
' drawer for the sale point. BuildCurrencyPaymentParts turns the plan into payment rows, and
' PostCurrencySale writes drawer movements and stamps the invoice header inside the caller's
' connection and transaction. EnsureCurrencySaleSchema must have run first so the columns exist;
' its triggers lock the invoice and its payments once the header carries a currency code.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient

Public Module CurrencySaleHelper

    ' ============ بيع المنتج بعملة أجنبية ============
    '
    ' الفكرة انعكاس للشراء: الفاتورة نفسها بتفضل بالجنيه (نفس المجاميع والمخازن والمحافظ)،
    ' المبالغ بالعملة الأجنبية بتتحفظ كبيانات فاتورة + حركة نقدية في درج ورق العملة.
    '
    ' السعر: سعر أجنبي للصنف = السعر بالجنيه زيادة نسبة المضاعفة (متخزن في العملة).
    ' الصنف اللي متعلّم عليه بلا مضاعفة بيتباع بسعره بالجنيه.
    '
    ' الفاتورة المسجّلة بعملة أجنبية بتتدفع كلها بالعملة دي في نفس لحظة التسجيل
    ' (بدون "تبقى للعميل"). الفلوس بترجع بالصرف العادي.

    ''' <summary>
    ''' نوع الدفع في جدول Invoice_Payment لمدفوعات الفواتير بعملة أجنبية.
    ''' </summary>
    Public Const PaymentMethodForeignCurrency As Integer = 9
    Public Const PaymentModeForeignCurrency As String = "عملة أجنبية"
    ''' <summary>
    ''' Movement type tags passed to CurrencyCashHelper.PostCurrencyCashMovement by
    ''' PostCurrencySale; GetShiftForeignChangeEgp filters on the literal 'CHANGE', so the two must
    ''' stay equal.
    ''' </summary>
    Public Const CurrencyMovementSale As String = "SALE"
    Public Const CurrencyMovementChange As String = "CHANGE"

    ''' <summary>
    ''' Key that marks pound amounts in the tenders dictionary, compared case-insensitively, and the
    ''' change currency used when none is given.
    ''' </summary>
    Public Const EgpCode As String = "EGP"

    ''' <summary>يضمن أعمدة الفاتورة الأجنبية + التريجر اللي بيحمي الفاتورة المدفوعة بالعملة.</summary>
    Public Function EnsureCurrencySaleSchema(connectionString As String) As Boolean
        ' The cash-drawer schema is ensured before this module's own columns and triggers.
        CurrencyCashHelper.EnsureCurrencyCashSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Each ALTER is guarded by COL_LENGTH so the batch can rerun on every start. Every
            ' added column is nullable, so existing rows and inserts that omit them keep working.
            Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.Product', 'NoForeignMarkup') IS NULL ALTER TABLE dbo.Product ADD NoForeignMarkup bit NULL;
IF COL_LENGTH('dbo.InvoiceInfo', 'CurrencyCode') IS NULL ALTER TABLE dbo.InvoiceInfo ADD CurrencyCode nvarchar(3) NULL;
IF COL_LENGTH('dbo.InvoiceInfo', 'CurrencyRate') IS NULL ALTER TABLE dbo.InvoiceInfo ADD CurrencyRate decimal(18,6) NULL;
IF COL_LENGTH('dbo.InvoiceInfo', 'CurrencyMarkupPercent') IS NULL ALTER TABLE dbo.InvoiceInfo ADD CurrencyMarkupPercent decimal(9,4) NULL;
IF COL_LENGTH('dbo.InvoiceInfo', 'CurrencyTotal') IS NULL ALTER TABLE dbo.InvoiceInfo ADD CurrencyTotal decimal(18,4) NULL;
IF COL_LENGTH('dbo.InvoiceInfo', 'ChangeCurrencyCode') IS NULL ALTER TABLE dbo.InvoiceInfo ADD ChangeCurrencyCode nvarchar(3) NULL;
IF COL_LENGTH('dbo.InvoiceInfo', 'ChangeAmount') IS NULL ALTER TABLE dbo.InvoiceInfo ADD ChangeAmount decimal(18,4) NULL;
IF COL_LENGTH('dbo.Invoice_Payment', 'CurrencyCode') IS NULL ALTER TABLE dbo.Invoice_Payment ADD CurrencyCode nvarchar(3) NULL;
IF COL_LENGTH('dbo.Invoice_Payment', 'ForeignAmount') IS NULL ALTER TABLE dbo.Invoice_Payment ADD ForeignAmount decimal(18,4) NULL;
IF COL_LENGTH('dbo.Invoice_Payment', 'ExchangeRate') IS NULL ALTER TABLE dbo.Invoice_Payment ADD ExchangeRate decimal(18,6) NULL;", cn)
                cmd.ExecuteNonQuery()
            End Using

            ' تريجر يمنع تعديل/حذف فاتورة اتدفعت بالكامل بعملة أجنبية إلا لو اتعملها مرتجع.
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.TR_InvoiceInfo_CurrencyGuard_v1', N'TR') IS NOT NULL DROP TRIGGER dbo.TR_InvoiceInfo_CurrencyGuard_v1;", cn)
                cmd.ExecuteNonQuery()
            End Using
            ' CREATE TRIGGER must start its own batch in SQL Server, so drop and create run as
            ' separate commands. Each call therefore replaces the trigger body with the current
            ' one.
            Using cmd As New SqlCommand("
CREATE TRIGGER dbo.TR_InvoiceInfo_CurrencyGuard_v1 ON dbo.InvoiceInfo AFTER UPDATE, DELETE AS
BEGIN
    SET NOCOUNT ON;
    IF EXISTS (SELECT 1 FROM deleted d LEFT JOIN inserted i ON i.Inv_ID = d.Inv_ID
               WHERE d.CurrencyCode IS NOT NULL
                 AND (i.Inv_ID IS NULL
                      OR i.CurrencyCode IS NULL
                      OR ISNULL(i.GrandTotal, 0) <> ISNULL(d.GrandTotal, 0)
                      OR ISNULL(i.TotalPaid, 0) <> ISNULL(d.TotalPaid, 0)
                      OR ISNULL(i.InvoiceStatus, 1) <> ISNULL(d.InvoiceStatus, 1)))
        THROW 50061, N'الفاتورة دي اتدفعت بعملة أجنبية، ومينفعش تتعدل أو تتحذف. لو العميل رجّع حاجة اعمل مرتجع.', 1;
END", cn)
                ' The guard looks only at rows whose old CurrencyCode is set. Deleting such a row,
                ' clearing its currency, or changing GrandTotal, TotalPaid or InvoiceStatus (NULL
                ' status compared as 1) raises error 50061. Other columns can still be updated.
                cmd.ExecuteNonQuery()
            End Using

            ' تريجر ثاني يمنع تغيير أي دفعة لفاتورة اتدفعت بالعملة.
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.TR_InvoicePayment_CurrencyGuard_v1', N'TR') IS NOT NULL DROP TRIGGER dbo.TR_InvoicePayment_CurrencyGuard_v1;", cn)
                cmd.ExecuteNonQuery()
            End Using
            ' The payment guard finds the header through the old InvoiceID, so it covers payments
            ' of any invoice whose header has a currency code. It fires only on update and delete,
            ' so new payment rows can still be inserted.
            Using cmd As New SqlCommand("
CREATE TRIGGER dbo.TR_InvoicePayment_CurrencyGuard_v1 ON dbo.Invoice_Payment AFTER UPDATE, DELETE AS
BEGIN
    SET NOCOUNT ON;
    -- Deleted, or its money / account / currency changed. Other columns (names, notes) may still be refreshed.
    IF EXISTS (SELECT 1 FROM deleted d JOIN dbo.InvoiceInfo h ON h.Inv_ID = d.InvoiceID
               LEFT JOIN inserted i ON i.IP_ID = d.IP_ID
               WHERE h.CurrencyCode IS NOT NULL
                 AND (i.IP_ID IS NULL
                      OR ISNULL(i.TotalPaid, 0) <> ISNULL(d.TotalPaid, 0)
                      OR ISNULL(i.FinanceAccountID, 0) <> ISNULL(d.FinanceAccountID, 0)
                      OR ISNULL(i.InvoiceID, 0) <> ISNULL(d.InvoiceID, 0)
                      OR ISNULL(i.CurrencyCode, N'') <> ISNULL(d.CurrencyCode, N'')
                      OR ISNULL(i.ForeignAmount, 0) <> ISNULL(d.ForeignAmount, 0)))
        THROW 50062, N'دفعات فاتورة بعملة أجنبية مينفعش تتغير. لو العميل رجّع حاجة اعمل مرتجع.', 1;
END", cn)
                ' Deletes raise 50062, as do changes to TotalPaid, FinanceAccountID, InvoiceID,
                ' CurrencyCode or ForeignAmount.
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Reaching here always returns True; SQL failures surface as exceptions instead.
        Return True
    End Function

    ' عمود لغة الإيصال.
    Public Function EnsureCurrencyReceiptSchema(connectionString As String) As Boolean
        ' Same rerunnable column add for the receipt language, a tinyint that holds the
        ' CurrencyReceiptLanguage value PostCurrencySale writes with CByte.
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("IF COL_LENGTH('dbo.InvoiceInfo', 'ReceiptLanguage') IS NULL ALTER TABLE dbo.InvoiceInfo ADD ReceiptLanguage tinyint NULL;", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' The three fixed modes in the settings win. Any other mode defers to the currency's own
    ''' receipt language, falling back to English when no currency is given.
    ''' </summary>
    Public Function ResolveReceiptLanguage(settings As CurrencyHelper.CurrencySettingsInfo, currency As CurrencyHelper.CurrencyInfo) As CurrencyHelper.CurrencyReceiptLanguage
        Select Case settings.ReceiptLanguageMode
            Case CurrencyHelper.CurrencyReceiptLanguageMode.AlwaysArabic
                Return CurrencyHelper.CurrencyReceiptLanguage.Arabic
            Case CurrencyHelper.CurrencyReceiptLanguageMode.AlwaysEnglish
                Return CurrencyHelper.CurrencyReceiptLanguage.English
            Case CurrencyHelper.CurrencyReceiptLanguageMode.AlwaysBoth
                Return CurrencyHelper.CurrencyReceiptLanguage.Both
            Case Else
                If currency Is Nothing Then Return CurrencyHelper.CurrencyReceiptLanguage.English
                Return currency.ReceiptLanguage
        End Select
    End Function

    ' -------- تخطيط مدفوعات العملة (طبقة الحساب؛ من غير أي قاعدة بيانات) --------

    Public Class CurrencySalePlan
        ''' <summary>
        ''' Result of BuildCurrencySalePlan. NetEgp is the invoice net in pounds and ForeignTotal
        ''' the rounded amount due in the invoice currency. EgpKept is the pounds the drawer keeps,
        ''' and Parts carry the rest, so EgpKept plus every part's EgpValue equals NetEgp.
        ''' </summary>
        Public Property InvoiceCurrency As String = ""
        Public Property InvoiceRate As Decimal
        Public Property MarkupPercent As Decimal
        Public Property NetEgp As Decimal
        Public Property ForeignTotal As Decimal
        ''' <summary>
        ''' Pounds handed over before change; EgpKept is this minus whatever pound change it can
        ''' cover.
        ''' </summary>
        Public Property EgpTendered As Decimal
        Public Property EgpKept As Decimal
        ''' <summary>
        ''' Pounds of change that had to come from converting foreign money. It is zero when the
        ''' tendered pounds cover the pound change or when change is given in a foreign currency.
        ''' </summary>
        Public ReadOnly Property ExchangeEgpTotal As Decimal
            Get
                Return Parts.Sum(Function(p) p.ExchangeEgp)
            End Get
        End Property
        Public Property Parts As New List(Of CurrencySalePart)
        Public Property ChangeCurrency As String = EgpCode
        ''' <summary>
        ''' Amount in ChangeCurrency units: pounds when that is EGP, otherwise units of the foreign
        ''' currency. Zero means no change.
        ''' </summary>
        Public Property ChangeAmount As Decimal
        ''' <summary>
        ''' Everything tendered, valued in pounds at each currency's rate and rounded to 2 decimals.
        ''' </summary>
        Public Property TenderedEgpEquivalent As Decimal
        ''' <summary>
        ''' BuildCurrencySalePlan leaves this at English; PostCurrencySale stores whatever the
        ''' caller sets here.
        ''' </summary>
        Public Property ReceiptLanguage As CurrencyHelper.CurrencyReceiptLanguage = CurrencyHelper.CurrencyReceiptLanguage.English
    End Class

    ''' <summary>
    ''' One foreign currency's share of a sale. ForeignAmount stays in the drawer as payment and is
    ''' worth EgpValue pounds. ExchangeForeign is extra money of the same currency converted to pay
    ''' pound change, worth ExchangeEgp. The drawer fields stay empty until AssignCurrencyDrawers
    ''' fills them.
    ''' </summary>
    Public Class CurrencySalePart
        Public Property CurrencyCode As String = ""
        Public Property ForeignAmount As Decimal
        Public Property EgpValue As Decimal
        Public Property Rate As Decimal
        Public Property ExchangeForeign As Decimal
        Public Property ExchangeEgp As Decimal
        Public Property DrawerAccountID As Integer
        Public Property DrawerName As String = ""
    End Class

    ''' <summary>تبني خطة الدفع (الأجزاء والباقي والصرف).</summary>
    Public Function BuildCurrencySalePlan(netEgp As Decimal,
                                          invoiceCurrency As CurrencyHelper.CurrencyInfo,
                                          currencies As IList(Of CurrencyHelper.CurrencyInfo),
                                          tenders As IDictionary(Of String, Decimal),
                                          changeCurrency As String,
                                          ByRef plan As CurrencySalePlan) As String
        ' An empty return string means success, and plan is set only then. Any other string is a
        ' message for the user, and plan stays Nothing.
        plan = Nothing
        If netEgp <= 0D Then Return "إجمالي الفاتورة صفر."
        If invoiceCurrency Is Nothing OrElse invoiceCurrency.Rate <= 0D Then Return "اختار عملة الفاتورة."

        ' Codes are matched case-insensitively; ToDictionary throws if the list holds the same
        ' code twice.
        Dim byCode = currencies.ToDictionary(Function(c) c.CurrencyCode, StringComparer.OrdinalIgnoreCase)
        ' The change currency is trimmed and upper-cased, and a blank value means pounds.
        changeCurrency = If(String.IsNullOrWhiteSpace(changeCurrency), EgpCode, changeCurrency.Trim().ToUpperInvariant())

        ' ForeignTotal is the net converted to the invoice currency and rounded to that currency's
        ' step. It, not NetEgp, sets what the customer owes.
        Dim p As New CurrencySalePlan With {
            .InvoiceCurrency = invoiceCurrency.CurrencyCode,
            .InvoiceRate = invoiceCurrency.Rate,
            .MarkupPercent = invoiceCurrency.MarkupPercent,
            .NetEgp = Math.Round(netEgp, 2),
            .ForeignTotal = CurrencyHelper.RoundToStep(CurrencyHelper.EgpToForeign(netEgp, invoiceCurrency.Rate), invoiceCurrency.RoundingStep),
            .ChangeCurrency = changeCurrency
        }

        Dim eEgp As Decimal = 0D
        Dim fParts As New List(Of Tuple(Of CurrencyHelper.CurrencyInfo, Decimal))

        For Each kv In tenders
            ' Amounts are first rounded to 4 decimals. A single negative amount rejects the whole
            ' tender and zeros are ignored. Pounds are then rounded to 2 decimals and pooled.
            Dim amount = Math.Round(kv.Value, 4)
            If amount < 0D Then Return "المبلغ المدفوع مينفعش يبقى بالسالب."
            If amount = 0D Then Continue For

            If String.Equals(kv.Key, EgpCode, StringComparison.OrdinalIgnoreCase) Then
                eEgp += Math.Round(amount, 2)
                Continue For
            End If

            Dim cur As CurrencyHelper.CurrencyInfo = Nothing
            ' Any other key must name an active currency with a positive rate; otherwise the plan
            ' fails, naming that code.
            If Not byCode.TryGetValue(kv.Key, cur) OrElse Not cur.IsActive OrElse cur.Rate <= 0D Then
                Return "العملة " & kv.Key & " مش مفعّلة."
            End If
            fParts.Add(Tuple.Create(cur, amount))
        Next

        ' At least one foreign amount is required, because an all-pound payment is not a currency
        ' sale.
        If fParts.Count = 0 Then Return "اكتب المدفوع بالعملة الأجنبية (لو الدفع كله جنيه احفظ الفاتورة عادي)."

        p.EgpTendered = eEgp

        ' Rate is pounds per unit here, so each foreign amount times its rate gives its pound
        ' value.
        Dim tenderedEgp = eEgp + fParts.Sum(Function(t) t.Item2 * t.Item1.Rate)
        p.TenderedEgpEquivalent = Math.Round(tenderedEgp, 2)

        ' المطلوب من الأجزاء الأجنبية = المجموع المقرّب × سعر الفاتورة.
        Dim neededFromForeign = p.ForeignTotal * invoiceCurrency.Rate
        ' Positive change is overpayment in pounds, measured against the rounded foreign total. If
        ' ForeignTotal is 20 USD at rate 50, the need is 1000 pounds, so tendering 25 USD (1250)
        ' gives change 250.
        Dim change = tenderedEgp - neededFromForeign

        ' A shortfall of more than 0.005 pounds fails. It is reported in the invoice currency
        ' rounded to 0.01 and also in pounds.
        If change < -0.005D Then
            Return "المدفوع أقل من المطلوب بـ " & CurrencyHelper.RoundToStep(-change / invoiceCurrency.Rate, 0.01D).ToString("0.##") & _
                   " " & invoiceCurrency.CurrencyCode & " (" & (-change).ToString("N2") & " جنيه)."
        End If
        ' A second floor against the unrounded net allows the tender to fall at most one rounding
        ' step of the invoice currency below it.
        If tenderedEgp < p.NetEgp - invoiceCurrency.RoundingStep * invoiceCurrency.Rate Then
            Return "المدفوع أقل من صافي الفاتورة."
        End If

        ' الباقي: بالجنيه أو بنفس العملة اللي العميل دفع بيها.
        Dim changeEgp As Decimal = 0D
        ' Pound change counts only above 0.005 and is rounded to 2 decimals.
        If changeCurrency = EgpCode Then
            changeEgp = If(change > 0.005D, Math.Round(change, 2), 0D)
            p.ChangeAmount = changeEgp
        Else
            Dim cur As CurrencyHelper.CurrencyInfo = Nothing
            If Not byCode.TryGetValue(changeCurrency, cur) Then Return "عملة الباقي مش موجودة."
            ' الباقي يرجع بنفس العملة اللي العميل دفع بيها؛ مينفعش نصرف عملة ملهاش حركة في الفاتورة.
            Dim tendered = fParts.FirstOrDefault(Function(t) t.Item1.CurrencyCode = cur.CurrencyCode)
            If tendered Is Nothing Then Return "الباقي بالـ " & changeCurrency & " لازم يكون من نفس العملة اللي العميل دفع بيها."
            ' Foreign change is the pound change divided by that currency's rate, e.g. 250 pounds
            ' at rate 50 gives 5. It must stay below the amount tendered in that currency, so that
            ' currency still pays something.
            Dim changeForeign = If(change > 0.005D, Math.Round(change / cur.Rate, 2), 0D)
            If changeForeign < 0D Then changeForeign = 0D
            If changeForeign >= tendered.Item2 Then Return "الباقي أكبر من المدفوع بالـ " & changeCurrency & "؛ اختار الباقي بعملة تانية."
            p.ChangeAmount = changeForeign
        End If

        ' Tendered pounds pay the pound change first, and what is left stays as payment. If the
        ' change exceeds the pounds tendered, EgpKept is 0 and the excess becomes
        ' exchangeEgpTotal, funded by converting foreign money; otherwise that total is 0.
        p.EgpKept = Math.Max(0D, eEgp - changeEgp)
        Dim exchangeEgpTotal = changeEgp - (eEgp - p.EgpKept)
        ' egpLeft is what the foreign parts must cover in pounds; if tendered pounds already cover
        ' the net, they have nothing left to pay.
        Dim egpLeft = p.NetEgp - p.EgpKept
        If egpLeft <= 0D Then Return "الجنيه المدفوع مغطي الفاتورة كلها؛ احفظها عادي من غير عملة."

        ' الباقي بالعملة بيتخصم من المدفوع بنفس العملة، وبعدين الجنيه بيتوزع على العملات بنسبة قيمتها.
        Dim eps As New List(Of Tuple(Of CurrencyHelper.CurrencyInfo, Decimal))
        For Each f In fParts
            Dim adjustedForeign = f.Item2
            If changeCurrency <> EgpCode AndAlso f.Item1.CurrencyCode = changeCurrency Then
                adjustedForeign = adjustedForeign - p.ChangeAmount
            End If
            eps.Add(Tuple.Create(f.Item1, adjustedForeign))
        Next
        ' Values the remaining foreign money in pounds; it is the denominator of each currency's
        ' weight.
        Dim epsEgpTotal = eps.Sum(Function(t) t.Item2 * t.Item1.Rate)
        If epsEgpTotal <= 0D Then Return "مفيش عملة أجنبية فاضلة بعد الباقي."

        Dim egpRemaining = egpLeft
        Dim exchangeRemaining = Math.Max(0D, exchangeEgpTotal)
        ' Each currency gets a share of egpLeft and of the exchange total in proportion to its
        ' pound value, rounded to 2 decimals. The last entry takes the remainder, so the parts sum
        ' exactly to both totals.
        For i = 0 To eps.Count - 1
            Dim ep = eps(i)
            Dim last = (i = eps.Count - 1)
            Dim weight = ep.Item2 * ep.Item1.Rate / epsEgpTotal
            Dim partEgp = If(last, egpRemaining, Math.Round(egpLeft * weight, 2))
            Dim partExchangeEgp = If(last, exchangeRemaining, Math.Round(Math.Max(0D, exchangeEgpTotal) * weight, 2))
            egpRemaining -= partEgp
            exchangeRemaining -= partExchangeEgp
            ' A currency's converted share is its amount times the fraction of its allotment that
            ' is exchange. In the 25 USD example, egpLeft is 1000 and exchange is 250, so 25 × 250
            ' / 1250 = 5 USD is converted and 20 USD remains as payment.
            Dim partExchangeForeign = If(partEgp + partExchangeEgp > 0D, Math.Round(ep.Item2 * partExchangeEgp / (partEgp + partExchangeEgp), 4), 0D)
            p.Parts.Add(New CurrencySalePart With {
                .CurrencyCode = ep.Item1.CurrencyCode,
                .Rate = ep.Item1.Rate,
                .ForeignAmount = ep.Item2 - partExchangeForeign,
                .EgpValue = partEgp,
                .ExchangeForeign = partExchangeForeign,
                .ExchangeEgp = partExchangeEgp
            })
        Next

        ' Every part must keep a positive payment and a positive pound value, or the plan is
        ' refused.
        If p.Parts.Any(Function(p1) p1.ForeignAmount <= 0D OrElse p1.EgpValue <= 0D) Then
            Return "توزيع المدفوع على العملات مش مظبوط؛ راجع المبالغ."
        End If

        plan = p
        Return ""
    End Function

    ' -------- المضاعفة --------

    ''' <summary>سعر الصنف بالعملة الأجنبية: السعر بالجنيه + نسبة المضاعفة.</summary>
    Public Function ForeignLinePrice(price As Decimal, markupPercent As Decimal, productExcluded As Boolean) As Decimal
        ' A zero or negative markup, or an excluded product, keeps the pound price. Otherwise, for
        ' example, 100 with 5 percent becomes 105, rounded to 4 decimals away from zero.
        If markupPercent <= 0D OrElse productExcluded Then Return price
        Return Math.Round(price * (1D + markupPercent / 100D), 4, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>الأصناف اللي متعلّم عليها "بلا مضاعفة".</summary>
    Public Function LoadNoForeignMarkupProducts(connectionString As String, productIds As IEnumerable(Of Integer)) As HashSet(Of Integer)
        Dim result As New HashSet(Of Integer)
        ' Only positive, distinct IDs are queried, and they are joined into the IN list as
        ' integers. An empty list returns an empty set without opening a connection.
        Dim ids = productIds.Where(Function(x) x > 0).Distinct().ToList()
        If ids.Count = 0 Then Return result

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' A NULL flag counts as not excluded.
            Using cmd As New SqlCommand("SELECT PID FROM dbo.Product WHERE ISNULL(NoForeignMarkup, 0) = 1 AND PID IN (" & String.Join(",", ids) & ")", cn)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        result.Add(Convert.ToInt32(rd(0)))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    Public Function IsProductNoForeignMarkup(connectionString As String, productId As Integer) As Boolean
        ' Non-positive IDs are filtered out before the query, so they return False.
        Return LoadNoForeignMarkupProducts(connectionString, {productId}).Contains(productId)
    End Function

    ''' <summary>تحديث في نفس ترانزاكشن الحفظ.</summary>
    Public Sub SaveProductNoForeignMarkup(cn As SqlConnection, tr As SqlTransaction, productId As Integer, value As Boolean)
        If productId <= 0 Then Return
        ' Runs on the caller's connection and transaction, so it commits or rolls back with the
        ' product save. Non-positive IDs are skipped, and the WHERE skips the write when the
        ' stored flag (NULL read as false) already matches.
        Using cmd As New SqlCommand("UPDATE dbo.Product SET NoForeignMarkup = @V WHERE PID = @ID AND ISNULL(NoForeignMarkup, 0) <> @V", cn, tr)
            cmd.Parameters.Add("@V", SqlDbType.Bit).Value = value
            cmd.Parameters.AddWithValue("@ID", productId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' -------- درج العملة + الترحيل --------

    ''' <summary>يحدّد درج كل عملة في الخطة بناءً على نقطة البيع.</summary>
    Public Function AssignCurrencyDrawers(connectionString As String,
                                          posPointId As Integer,
                                          plan As CurrencySalePlan) As String
        ' A device without a sale point cannot have currency drawers, so the plan is refused.
        If posPointId <= 0 Then
            Return "الجهاز ده مش مربوط بنقطة بيع، فمفيش درج عملة."
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            For Each part In plan.Parts
                ' The drawer is an active currency-cash account (type 4, with NULL IsActive
                ' counting as active) linked to this sale point in the part's currency. With no
                ' ORDER BY, SQL Server picks among several matches.
                Using cmd As New SqlCommand("SELECT TOP 1 AccountID, AccountName FROM dbo.FinanceAccount
WHERE AccountType = 4 AND LinkedPosPointID = @P AND CurrencyCode = @C AND ISNULL(IsActive, 1) = 1", cn)
                    cmd.Parameters.AddWithValue("@P", posPointId)
                    cmd.Parameters.AddWithValue("@C", part.CurrencyCode)
                    Using rd = cmd.ExecuteReader()
                        If Not rd.Read() Then
                            ' The first currency without a drawer stops the loop with a message;
                            ' parts before it keep the drawer already written into the plan.
                            Return "نقطة البيع دي مالهاش درج " & part.CurrencyCode & "." & vbCrLf &
                                   "اعمله من «حسابات ← خزن وأدراج العملات الأجنبية ← أدراج العملات لنقاط البيع»."
                        End If
                        ' Results go straight into the plan's parts, which PostCurrencySale and
                        ' BuildCurrencyPaymentParts read later.
                        part.DrawerAccountID = rd.GetInt32(0)
                        part.DrawerName = rd.GetString(1)
                    End Using
                End Using
            Next
        End Using
        Return ""
    End Function

    ''' <summary>ترحل مدفوعات الفاتورة في درج العملة: SALE لكل جزء وCHANGE للجزء اللي اتصرف.</summary>
    Public Sub PostCurrencySale(cn As SqlConnection,
                                tr As SqlTransaction,
                                plan As CurrencySalePlan,
                                invoiceId As Integer,
                                shiftId As Integer?)
        Dim cashDrawerID As Decimal = 0D

        ' Each part posts a SALE movement of its kept foreign amount and pound value to its
        ' drawer. A CHANGE movement is added only when foreign money was converted for pound
        ' change, so DrawerAccountID must already be set.
        For Each part In plan.Parts
            CurrencyCashHelper.PostCurrencyCashMovement(cn, tr, CurrencyMovementSale, part.CurrencyCode, 0, part.DrawerAccountID,
                                                               part.ForeignAmount, part.EgpValue, _
                "INVOICE", invoiceId, shiftId, Nothing, cashDrawerID, -1D, 0L)
            If part.ExchangeForeign > 0D AndAlso part.ExchangeEgp > 0D Then
                CurrencyCashHelper.PostCurrencyCashMovement(cn, tr, CurrencyMovementChange, part.CurrencyCode, 0, part.DrawerAccountID,
                                                                   part.ExchangeForeign, part.ExchangeEgp, "INVOICE", invoiceId, shiftId, _
                    "باقي بالجنيه للعميل", cashDrawerID, -1D, 0L)
            End If
        Next

        ' Setting CurrencyCode arms the invoice guard trigger. Any later change to GrandTotal,
        ' TotalPaid or InvoiceStatus, clearing the currency, or deleting the row raises 50061,
        ' even in this transaction, so totals and status must be final before this call.
        Using cmd As New SqlCommand("UPDATE dbo.InvoiceInfo SET CurrencyCode=@C, CurrencyRate=@R, CurrencyMarkupPercent=@M, CurrencyTotal=@T,
       ChangeCurrencyCode=@CC, ChangeAmount=@CA, ReceiptLanguage=@L WHERE Inv_ID=@ID", cn, tr)
            cmd.Parameters.AddWithValue("@L", CByte(plan.ReceiptLanguage))
            cmd.Parameters.AddWithValue("@C", plan.InvoiceCurrency)
            cmd.Parameters.Add("@R", SqlDbType.Decimal).Value = plan.InvoiceRate
            cmd.Parameters("@R").Precision = 18 : cmd.Parameters("@R").Scale = 6
            cmd.Parameters.Add("@M", SqlDbType.Decimal).Value = plan.MarkupPercent
            cmd.Parameters("@M").Precision = 9 : cmd.Parameters("@M").Scale = 4
            cmd.Parameters.Add("@T", SqlDbType.Decimal).Value = plan.ForeignTotal
            cmd.Parameters("@T").Precision = 18 : cmd.Parameters("@T").Scale = 4
            ' Change columns are stored only when there is change; otherwise both stay NULL.
            cmd.Parameters.AddWithValue("@CC", If(plan.ChangeAmount > 0D, DirectCast(plan.ChangeCurrency, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@CA", If(plan.ChangeAmount > 0D, DirectCast(plan.ChangeAmount, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>يبني المدفوعات اللي هتتكتب في Invoice_Payment بتوزيع الجنيه حسب كل عملة.</summary>
    Public Function BuildCurrencyPaymentParts(plan As CurrencySalePlan) As List(Of InvoicePaymentPartInfo)
        Dim parts As New List(Of InvoicePaymentPartInfo)
        ' Pounds kept become a method-1 row, and each foreign part becomes a method-9 row whose
        ' Amount is its pound value, so the rows add up to NetEgp. The reference reads like "USD
        ' 20 @ 50".
        If plan.EgpKept > 0D Then
            parts.Add(New InvoicePaymentPartInfo With {.PaymentMethodCode = 1, .Amount = plan.EgpKept})
        End If
        For Each ep In plan.Parts
            parts.Add(New InvoicePaymentPartInfo With {
                .PaymentMethodCode = PaymentMethodForeignCurrency,
                .Amount = ep.EgpValue,
                .FinanceAccountID = ep.DrawerAccountID,
                .FinanceAccountType = FinanceAccountType.CurrencyCash,
                .FinanceAccountName = ep.DrawerName,
                .PaymentReference = ep.CurrencyCode & " " & ep.ForeignAmount.ToString("0.##") & " @ " & ep.Rate.ToString("0.####"),
                .CurrencyCode = ep.CurrencyCode,
                .ForeignAmount = ep.ForeignAmount,
                .ExchangeRate = ep.Rate
            })
        Next

        Return parts
    End Function

    ''' <summary>إجمالي الباقي اللي اتصرف بالجنيه (عملات لها قيمه بالجنيه) في شيفت.</summary>
    Public Function GetShiftForeignChangeEgp(cn As SqlConnection, shiftId As Integer) As Decimal
        ' Returns 0 when the movement table does not exist yet or the shift has no CHANGE rows.
        ' Otherwise it returns the pound value of all CHANGE movements in the shift, rounded to 2
        ' decimals.
        Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.CurrencyCashMovement', N'U') IS NULL SELECT CAST(0 AS decimal(18,4))
ELSE SELECT ISNULL(SUM(EgpAmount), 0) FROM dbo.CurrencyCashMovement WHERE MovementType = N'CHANGE' AND ShiftID = @S", cn)
            cmd.Parameters.AddWithValue("@S", shiftId)
            Return Math.Round(Convert.ToDecimal(cmd.ExecuteScalar()), 2)
        End Using
    End Function

End Module
