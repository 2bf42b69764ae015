' Loads a foreign-currency invoice from SQL Server and turns it into a receipt that can be
' printed, previewed, rendered to a bitmap or sent as plain text. LoadCurrencyReceiptData fills a
' CurrencyReceiptData with the header, company, lines, tendered amounts and change. BuildLines
' turns that data into a flat list of layout lines. DrawLines measures or paints those lines and
' is shared by the print document, the paper-size calculation and the bitmap renderer. The text
' builder reads the same data but formats it on its own, with no layout lines.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Text
Imports System.Windows.Forms

Public Module CurrencyReceiptHelper

    Public Class CurrencyReceiptItem
        Public Property NameEn As String = ""
        Public Property NameAr As String = ""
        Public Property UnitEn As String = ""
        Public Property UnitAr As String = ""
        Public Property Qty As Decimal
        Public Property TotalEgp As Decimal
        Public Property TotalForeign As Decimal
    End Class

    Public Class CurrencyReceiptPayment
        Public Property CurrencyCode As String = ""
        Public Property Symbol As String = ""
        Public Property Amount As Decimal
    End Class

    Public Class CurrencyReceiptData
        Public Property CompanyName As String = ""
        Public Property Address As String = ""
        Public Property Phone As String = ""
        Public Property InvoiceNo As String = ""
        Public Property InvoiceDate As Date
        Public Property Cashier As String = ""
        Public Property CurrencyCode As String = ""
        Public Property Symbol As String = ""
        Public Property Rate As Decimal
        Public Property NetEgp As Decimal
        Public Property ForeignTotal As Decimal
        Public Property DiscountForeign As Decimal
        Public Property ChargesForeign As Decimal
        Public Property Items As New List(Of CurrencyReceiptItem)
        Public Property Tendered As New List(Of CurrencyReceiptPayment)
        Public Property ChangeCurrency As String = ""
        Public Property ChangeSymbol As String = ""
        Public Property ChangeAmount As Decimal
        Public Property Language As CurrencyHelper.CurrencyReceiptLanguage = CurrencyHelper.CurrencyReceiptLanguage.English

        ' Subtotal reconstructed from the stored lines; the remainder is the rounding.
        Public ReadOnly Property SubtotalForeign As Decimal
            Get
                Return Items.Sum(Function(i) i.TotalForeign)
            End Get
        End Property

        Public ReadOnly Property RoundingForeign As Decimal
            Get
                Return ForeignTotal - (SubtotalForeign - DiscountForeign + ChargesForeign)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Layout kinds read by DrawLines. Center is centred text, Pair is a label with a value on the
    ''' same row, Separator is a dashed rule and Wrap is full-width text that may span several rows.
    ''' </summary>
    Private Enum LineKind
        Center
        Pair
        Separator
        Wrap
    End Enum

    ''' <summary>
    ''' Center lines take their direction from CenterRtl and other kinds from RightToLeft. FontKey
    ''' selects a font through GetFont, and Value is only read for Pair lines.
    ''' </summary>
    Private Class ReceiptLine
        Public CenterRtl As Boolean
        Public Kind As LineKind
        Public Text As String = ""
        Public Value As String = ""
        Public FontKey As Integer
        Public RightToLeft As Boolean
    End Class

    ''' <summary>
    ''' Layout width and margin shared by printing and bitmap rendering. The 292-wide paper and
    ''' bitmap sizes elsewhere equal this width plus about two margins.
    ''' </summary>
    Private Const ReceiptWidth As Single = 280.0F
    Private Const ReceiptMargin As Single = 6.0F

    ''' <summary>
    ''' Returns Nothing if the invoice number is blank, if the currency columns are missing from the
    ''' schema, or if no currency invoice matches. Callers treat Nothing as "no currency receipt for
    ''' this invoice".
    ''' </summary>
    Public Function LoadCurrencyReceiptData(connectionString As String, invoiceNo As String) As CurrencyReceiptData
        If String.IsNullOrWhiteSpace(invoiceNo) Then Return Nothing
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()

            ' Schema probe, so that databases without the currency columns give Nothing instead of
            ' a SQL error on the main query.
            Using chk As New SqlClient.SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.InvoiceInfo','CurrencyCode') IS NULL OR COL_LENGTH('dbo.InvoiceInfo','ReceiptLanguage') IS NULL THEN 0 ELSE 1 END", con)
                If CInt(chk.ExecuteScalar()) = 0 Then Return Nothing
            End Using

            Dim d As New CurrencyReceiptData
            Dim invID As Integer

            ' If several rows share the trimmed invoice number, the one with the highest Inv_ID
            ' wins. Rows without a CurrencyCode are excluded. The Symbol falls back to the
            ' currency code when no Currency row joins.
            Using cmd As New SqlClient.SqlCommand("
SELECT TOP 1 i.Inv_ID, RTRIM(i.InvoiceNo), i.InvoiceDate, ISNULL(i.EmployeeSerial, N''), i.CurrencyCode, i.CurrencyRate,
       CAST(ISNULL(i.GrandTotal, 0) AS decimal(18,4)), ISNULL(i.CurrencyTotal, 0),
       CAST(ISNULL(i.InvoiceDiscountAmount, 0) AS decimal(18,4)),
       CAST(ISNULL(i.ExtraCharges, 0) + ISNULL(i.DeliveryCharges, 0) AS decimal(18,4)),
       ISNULL(i.ChangeCurrencyCode, N''), ISNULL(i.ChangeAmount, 0), ISNULL(i.ReceiptLanguage, 1), ISNULL(c.Symbol, i.CurrencyCode)
FROM dbo.InvoiceInfo i
LEFT JOIN dbo.Currency c ON c.CurrencyCode = i.CurrencyCode
WHERE RTRIM(i.InvoiceNo) = @No AND i.CurrencyCode IS NOT NULL
ORDER BY i.Inv_ID DESC", con)
                cmd.Parameters.AddWithValue("@No", invoiceNo.Trim())
                Using r = cmd.ExecuteReader()
                    If Not r.Read() Then Return Nothing
                    invID = r.GetInt32(0)
                    d.InvoiceNo = r.GetString(1)
                    ' A missing invoice date falls back to the current time, so the receipt still
                    ' shows a date.
                    d.InvoiceDate = If(r.IsDBNull(2), Date.Now, Convert.ToDateTime(r(2)))
                    d.Cashier = r.GetString(3)
                    d.CurrencyCode = r.GetString(4)
                    d.Rate = r.GetDecimal(5)
                    d.NetEgp = r.GetDecimal(6)
                    d.ForeignTotal = r.GetDecimal(7)
                    ' Discount and charges are stored in EGP and converted to the invoice currency
                    ' at its rate, rounded to 2 places. For example, 50 EGP at a rate of 48.5
                    ' gives 1.03. A rate of zero or less yields 0 instead of dividing.
                    d.DiscountForeign = If(d.Rate > 0, Math.Round(r.GetDecimal(8) / d.Rate, 2), 0D)
                    d.ChargesForeign = If(d.Rate > 0, Math.Round(r.GetDecimal(9) / d.Rate, 2), 0D)
                    d.ChangeCurrency = r.GetString(10)
                    d.ChangeAmount = r.GetDecimal(11)
                    ' The stored byte is cast directly to the enum, with 1 as the default when it
                    ' is NULL. A value outside the enum falls into the English branch of Label.
                    d.Language = DirectCast(Convert.ToByte(r(12)), CurrencyHelper.CurrencyReceiptLanguage)
                    d.Symbol = r.GetString(13)
                End Using
            End Using

            ' Uses the first Company row by ID. If the table is empty, the three fields stay
            ' empty, and center() later skips the blank ones.
            Using cmd As New SqlClient.SqlCommand("SELECT TOP 1 RTRIM(ISNULL(CompanyName, N'')), ISNULL(Address, N''), RTRIM(ISNULL(ContactNo, N'')) FROM dbo.Company ORDER BY ID", con)
                Using r = cmd.ExecuteReader()
                    If r.Read() Then
                        d.CompanyName = r.GetString(0).Trim()
                        d.Address = r.GetString(1).Trim()
                        d.Phone = r.GetString(2).Trim()
                    End If
                End Using
            End Using

            ' The Arabic name falls back through two Arabic columns to the English name. The
            ' English unit is looked up by matching the stored unit name against
            ' UnitMaster.ArabicName, and the stored name is kept when there is no match.
            Using cmd As New SqlClient.SqlCommand("
SELECT RTRIM(ISNULL(p.ProductName, N'')),
       COALESCE(NULLIF(LTRIM(RTRIM(p.ProductNameAr)), N''), NULLIF(LTRIM(RTRIM(p.product_name_ar)), N''), RTRIM(ISNULL(p.ProductName, N''))),
       ISNULL(ip.UnitName, N''),
       ISNULL((SELECT TOP 1 u.EnglishName FROM dbo.UnitMaster u WHERE u.ArabicName = ip.UnitName), ISNULL(ip.UnitName, N'')),
       -- Qty is saved in the smallest unit; UnitQty is the sold unit's factor (100 tablets = 1 box).
       CAST(CASE WHEN ISNULL(ip.UnitQty, 0) > 0 THEN ip.Qty / ip.UnitQty ELSE ip.Qty END AS decimal(18,4)), CAST(ip.TotalAmount AS decimal(18,4))
FROM dbo.Invoice_Product ip
LEFT JOIN dbo.Product p ON p.PID = ip.ProductID
WHERE ip.InvoiceID = @ID
ORDER BY ip.IPo_ID", con)
                cmd.Parameters.AddWithValue("@ID", invID)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim egp As Decimal = r.GetDecimal(5)
                        d.Items.Add(New CurrencyReceiptItem With {
                            .NameEn = r.GetString(0).Trim(),
                            .NameAr = r.GetString(1).Trim(),
                            .UnitAr = r.GetString(2).Trim(),
                            .UnitEn = r.GetString(3).Trim(),
                            .Qty = r.GetDecimal(4),
                            .TotalEgp = egp,
                            .TotalForeign = If(d.Rate > 0, Math.Round(egp / d.Rate, 2), 0D)
                        })
                    End While
                End Using
            End Using

            ' Keyed by currency code, case-insensitively. Each key accumulates the ForeignAmount
            ' of that currency's payment rows. netEgp accumulates TotalPaid from every other
            ' payment row.
            Dim tenderedEgp As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
            Dim netEgp As Decimal = 0D
            Using cmd As New SqlClient.SqlCommand("SELECT ISNULL(PaymentMethodCode, 0), CAST(TotalPaid AS decimal(18,4)), ISNULL(CurrencyCode, N''), ISNULL(ForeignAmount, 0)
FROM dbo.Invoice_Payment WHERE InvoiceID = @ID", con)
                cmd.Parameters.AddWithValue("@ID", invID)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        ' Only rows with method code 9 and a currency code count as foreign
                        ' tender. Every other row, including code 9 with an empty currency, adds
                        ' to the EGP total.
                        If Convert.ToInt32(r(0)) = 9 AndAlso r.GetString(2) <> "" Then
                            tenderedEgp(r.GetString(2)) = (If(tenderedEgp.ContainsKey(r.GetString(2)), tenderedEgp(r.GetString(2)), 0D)) + r.GetDecimal(3)
                        Else
                            netEgp += r.GetDecimal(1)
                        End If
                    End While
                End Using
            End Using

            Dim changeEgp As Decimal = 0D
            ' The IF guard makes this query return no result set when the movement table does not
            ' exist. The reader then yields no rows and nothing is added.
            Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.CurrencyCashMovement', N'U') IS NOT NULL
SELECT CurrencyCode, SUM(ForeignAmount), SUM(EgpAmount) FROM dbo.CurrencyCashMovement
WHERE SourceType = N'INVOICE' AND SourceID = @ID AND MovementType = N'CHANGE' GROUP BY CurrencyCode", con)
                cmd.Parameters.AddWithValue("@ID", invID)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        ' CHANGE movements add their foreign amount back onto that currency's
                        ' tendered total, and their EGP value is collected separately for the EGP
                        ' change adjustment below.
                        tenderedEgp(r.GetString(0)) = (If(tenderedEgp.ContainsKey(r.GetString(0)), tenderedEgp(r.GetString(0)), 0D)) + r.GetDecimal(1)
                        changeEgp += r.GetDecimal(2)
                    End While
                End Using
            End Using

            ' Change stored on the invoice is added back onto a tendered figure. For EGP change,
            ' netEgp grows by ChangeAmount minus the EGP already taken from CHANGE movements. For
            ' foreign change, the amount is added only if that currency was already tendered;
            ' otherwise it is not added to any tendered figure.
            If d.ChangeAmount > 0 Then
                If d.ChangeCurrency = "EGP" Then
                    netEgp += d.ChangeAmount - changeEgp
                ElseIf tenderedEgp.ContainsKey(d.ChangeCurrency) Then
                    tenderedEgp(d.ChangeCurrency) += d.ChangeAmount
                End If
            End If

            Dim symbolByCode As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Using cmd As New SqlClient.SqlCommand("SELECT CurrencyCode, Symbol FROM dbo.Currency", con)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        symbolByCode(r.GetString(0)) = r.GetString(1)
                    End While
                End Using
            End Using
            ' Resolves a display symbol and falls back to the code itself when the currency is
            ' unknown or its symbol is empty.
            Dim symbolOf As Func(Of String, String) =
                Function(code) If(symbolByCode.ContainsKey(code) AndAlso symbolByCode(code) <> "", symbolByCode(code), code)

            ' The invoice's own currency is listed first, then the other codes alphabetically.
            ' Currencies whose total is zero or negative are omitted.
            For Each code As String In tenderedEgp.Keys.OrderBy(Function(k) If(String.Equals(k, d.CurrencyCode, StringComparison.OrdinalIgnoreCase), 0, 1)).ThenBy(Function(k) k)
                If tenderedEgp(code) > 0 Then
                    d.Tendered.Add(New CurrencyReceiptPayment With {.CurrencyCode = code, .Symbol = symbolOf(code), .Amount = Math.Round(tenderedEgp(code), 2)})
                End If
            Next
            ' EGP tender prints only if it is above 0.004, so amounts that would round to 0.00 are
            ' not shown.
            If netEgp > 0.004D Then
                d.Tendered.Add(New CurrencyReceiptPayment With {.CurrencyCode = "EGP", .Symbol = "EGP", .Amount = Math.Round(netEgp, 2)})
            End If
            ' EGP change always shows "EGP". Other currencies use the Currency table symbol, with
            ' the code as fallback.
            d.ChangeSymbol = If(d.ChangeCurrency = "EGP", "EGP", symbolOf(d.ChangeCurrency))
            Return d
        End Using
    End Function

    ''' <summary>
    ''' Picks the label text by receipt language. Both joins them as "en / ar", and any unrecognised
    ''' language value falls back to English.
    ''' </summary>
    Private Function Label(d As CurrencyReceiptData, en As String, ar As String) As String
        Select Case d.Language
            Case CurrencyHelper.CurrencyReceiptLanguage.Arabic : Return ar
            Case CurrencyHelper.CurrencyReceiptLanguage.Both : Return en & " / " & ar
            Case Else : Return en
        End Select
    End Function

    ''' <summary>
    ''' Two decimals with group separators. No culture is passed, so the separators follow the
    ''' current thread culture.
    ''' </summary>
    Private Function Money(amount As Decimal, symbol As String) As String
        Return amount.ToString("#,##0.00") & " " & symbol
    End Function

    ''' <summary>
    ''' Produces the receipt as an ordered list of layout lines. Right-to-left direction is used
    ''' only for Arabic; Both stays left-to-right. Font keys map through GetFont: 2 is the large
    ''' bold title, 1 is bold, 3 is small and 0 is the regular body text.
    ''' </summary>
    Private Function BuildLines(d As CurrencyReceiptData) As List(Of ReceiptLine)
        Dim lines As New List(Of ReceiptLine)
        Dim rtl = (d.Language = CurrencyHelper.CurrencyReceiptLanguage.Arabic)
        ' Blank centred text is dropped entirely, so empty address or company fields leave no gap.
        Dim center = Sub(text As String, font As Integer)
                         If String.IsNullOrWhiteSpace(text) Then Return
                         lines.Add(New ReceiptLine With {.Kind = LineKind.Center, .Text = text, .FontKey = font, .CenterRtl = rtl})
                     End Sub
        Dim pair = Sub(text As String, value As String, font As Integer)
                       lines.Add(New ReceiptLine With {.Kind = LineKind.Pair, .Text = text, .Value = value, .FontKey = font, .RightToLeft = rtl})
                   End Sub
        Dim sep = Sub() lines.Add(New ReceiptLine With {.Kind = LineKind.Separator})

        center(d.CompanyName, 2)
        center(d.Address, 3)
        ' In Arabic the phone becomes a label/value pair so the number sits in its own
        ' left-to-right box. In the other languages it is a single centred line.
        If d.Phone <> "" Then
            If d.Language = CurrencyHelper.CurrencyReceiptLanguage.Arabic Then
                pair("تليفون", d.Phone, 3)
            Else
                center("Tel: " & d.Phone, 3)
            End If
        End If
        sep()
        pair(Label(d, "Invoice", "فاتورة"), d.InvoiceNo, 1)
        pair(Label(d, "Date", "التاريخ"), d.InvoiceDate.ToString("yyyy/MM/dd hh:mm tt", CultureInfo.InvariantCulture), 0)
        If d.Cashier <> "" Then pair(Label(d, "Cashier", "الكاشير"), d.Cashier, 0)
        sep()

        For Each it In d.Items
            Dim nm As String
            Select Case d.Language
                Case CurrencyHelper.CurrencyReceiptLanguage.Arabic : nm = it.NameAr
                ' In Both mode, identical names (ignoring case) print once. Otherwise the Arabic
                ' name goes on its own row through the embedded line feed.
                Case CurrencyHelper.CurrencyReceiptLanguage.Both : nm = If(String.Equals(it.NameAr, it.NameEn, StringComparison.OrdinalIgnoreCase), it.NameEn, it.NameEn & vbLf & it.NameAr)
                Case Else : nm = it.NameEn
            End Select
            lines.Add(New ReceiptLine With {.Kind = LineKind.Wrap, .Text = nm, .FontKey = 1, .RightToLeft = rtl})
            Dim unit = If(d.Language = CurrencyHelper.CurrencyReceiptLanguage.Arabic, it.UnitAr, it.UnitEn)
            ' The leading spaces indent the quantity row under the item name. "0.##" drops
            ' trailing zeros, so 2.5000 prints as 2.5 and 3 prints as 3.
            pair("   " & it.Qty.ToString("0.##") & " x " & unit, Money(it.TotalForeign, d.Symbol), 0)
        Next
        sep()

        ' Subtotal is printed only when a discount, charges or visible rounding exists. Otherwise
        ' it would just repeat the TOTAL.
        Dim hasCharges = d.DiscountForeign <> 0 OrElse d.ChargesForeign <> 0 OrElse Math.Abs(d.RoundingForeign) >= 0.01D
        If hasCharges Then pair(Label(d, "Subtotal", "الإجمالي قبل الخصم"), Money(d.SubtotalForeign, d.Symbol), 0)
        If d.DiscountForeign <> 0 Then pair(Label(d, "Discount", "خصم"), "-" & Money(d.DiscountForeign, d.Symbol), 0)
        If d.ChargesForeign <> 0 Then pair(Label(d, "Other charges", "مصاريف"), Money(d.ChargesForeign, d.Symbol), 0)
        If Math.Abs(d.RoundingForeign) >= 0.01D Then pair(Label(d, "Rounding", "تقريب"), Money(d.RoundingForeign, d.Symbol), 0)
        pair(Label(d, "TOTAL", "الإجمالي"), Money(d.ForeignTotal, d.Symbol), 2)
        pair(Label(d, "Rate", "سعر الصرف"), "1 " & d.CurrencyCode & " = " & d.Rate.ToString("0.00##") & " EGP", 3)
        pair(Label(d, "Total in EGP", "الإجمالي بالجنيه"), Money(d.NetEgp, "EGP"), 3)
        sep()
        For Each p In d.Tendered
            pair(Label(d, "Paid", "المدفوع"), Money(p.Amount, p.Symbol), 1)
        Next
        If d.ChangeAmount > 0 Then pair(Label(d, "Change", "الباقي"), Money(d.ChangeAmount, d.ChangeSymbol), 1)
        sep()
        center(Label(d, "Thank you - Get well soon", "شكراً لزيارتكم - ألف سلامة"), 1)
        Return lines
    End Function

    ''' <summary>
    ''' Returns a new Font on every call, and the caller must dispose it, as DrawLines does with
    ''' Using. Keys not listed, including 0, get the regular 8-point font.
    ''' </summary>
    Private Function GetFont(key As Integer) As Font
        Select Case key
            Case 1 : Return New Font("Tahoma", 8.5F, FontStyle.Bold)
            Case 2 : Return New Font("Tahoma", 11.0F, FontStyle.Bold)
            Case 3 : Return New Font("Tahoma", 7.5F)
            Case Else : Return New Font("Tahoma", 8.0F)
        End Select
    End Function

    ''' <summary>
    ''' Lays out lines from startIndex downward and returns the index of the first line that did not
    ''' fit, which equals lines.Count when all fit. The final y goes out through endY. With draw
    ''' False it only measures, which is how page height and bitmap height are found before
    ''' painting.
    ''' </summary>
    Private Function DrawLines(g As Graphics, lines As List(Of ReceiptLine), startIndex As Integer, left As Single, top As Single, width As Single, maxY As Single, draw As Boolean, ByRef endY As Single) As Integer
        Dim y = top
        Dim i = startIndex
        Using ltr As New StringFormat, rtl As New StringFormat(StringFormatFlags.DirectionRightToLeft),
              center As New StringFormat With {.Alignment = StringAlignment.Center},
              centerRtl As New StringFormat(StringFormatFlags.DirectionRightToLeft) With {.Alignment = StringAlignment.Center},
              rightAligned As New StringFormat With {.Alignment = StringAlignment.Far}
            While i < lines.Count
                Dim line = lines(i)
                Dim h As Single
                Using font = GetFont(line.FontKey)
                    Select Case line.Kind
                        Case LineKind.Separator
                            h = 8
                        Case LineKind.Center
                            h = g.MeasureString(line.Text, font, CInt(width), If(line.CenterRtl, centerRtl, center)).Height + 1
                        Case LineKind.Wrap
                            h = g.MeasureString(line.Text, font, CInt(width), If(line.RightToLeft, rtl, ltr)).Height + 1
                        Case Else
                            Dim valW = g.MeasureString(line.Value, font).Width + 2
                            ' A Pair's label wraps within the width left after the value, with a
                            ' 20-unit minimum. The row is at least one font line tall, even for an
                            ' empty label.
                            h = Math.Max(g.MeasureString(line.Text, font, CInt(Math.Max(20.0F, width - valW)), If(line.RightToLeft, rtl, ltr)).Height, font.GetHeight(g)) + 1
                    End Select

                    ' Stops when the next line would pass maxY. A line that starts at the top is
                    ' always placed, so an oversized line cannot stall pagination forever.
                    If y + h > maxY AndAlso y > top Then Exit While

                    If draw Then
                        Select Case line.Kind
                            Case LineKind.Separator
                                Using pen As New Pen(Color.Black, 1.0F) With {.DashStyle = Drawing2D.DashStyle.Dash}
                                    g.DrawLine(pen, left, y + 4, left + width, y + 4)
                                End Using
                            Case LineKind.Center
                                g.DrawString(line.Text, font, Brushes.Black, New RectangleF(left, y, width, h), If(line.CenterRtl, centerRtl, center))
                            Case LineKind.Wrap
                                g.DrawString(line.Text, font, Brushes.Black, New RectangleF(left, y, width, h), If(line.RightToLeft, rtl, ltr))
                            Case Else
                                Dim valW = g.MeasureString(line.Value, font).Width + 2
                                ' In right-to-left rows the value sits at the left edge and the
                                ' label fills the rest. In left-to-right rows the label is on the
                                ' left and the value is far-aligned across the full width.
                                If line.RightToLeft Then
                                    g.DrawString(line.Text, font, Brushes.Black, New RectangleF(left + valW, y, width - valW, h), rtl)
                                    g.DrawString(line.Value, font, Brushes.Black, New RectangleF(left, y, valW, h), ltr)
                                Else
                                    g.DrawString(line.Text, font, Brushes.Black, New RectangleF(left, y, width - valW, h), ltr)
                                    g.DrawString(line.Value, font, Brushes.Black, New RectangleF(left, y, width, h), rightAligned)
                                End If
                        End Select
                    End If
                    y += h
                End Using
                i += 1
            End While
        End Using
        endY = y
        Return i
    End Function

    ''' <summary>
    ''' Prints the prepared lines across as many pages as needed. _next carries the first undrawn
    ''' line index from one page to the next.
    ''' </summary>
    Private Class CurrencyReceiptDocument
        Inherits PrintDocument
        Private ReadOnly _lines As List(Of ReceiptLine)
        Private _next As Integer
        Public Sub New(lines As List(Of ReceiptLine), invoiceNo As String)
            _lines = lines
            DocumentName = "Receipt " & invoiceNo
            OriginAtMargins = False
        End Sub
        ''' <summary>
        ''' Resetting here lets the same document be printed again, for example from the preview
        ''' dialog after rendering, starting at the first line.
        ''' </summary>
        Protected Overrides Sub OnBeginPrint(e As PrintEventArgs)
            MyBase.OnBeginPrint(e)
            _next = 0
        End Sub
        Protected Overrides Sub OnPrintPage(e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            ' The width is capped at ReceiptWidth but shrinks to fit narrower pages. The bottom
            ' margin is taken from the page height to get the limit for DrawLines.
            Dim w = Math.Min(ReceiptWidth, e.PageBounds.Width - 2 * ReceiptMargin)
            Dim endY As Single
            _next = DrawLines(e.Graphics, _lines, _next, ReceiptMargin, ReceiptMargin, w, e.PageBounds.Height - ReceiptMargin, True, endY)
            e.HasMorePages = _next < _lines.Count
        End Sub
    End Class

    ''' <summary>
    ''' Copies are clamped to the range 1 to 99. Margins are zeroed because DrawLines applies
    ''' ReceiptMargin itself.
    ''' </summary>
    Private Function CreateDocument(d As CurrencyReceiptData, printerName As String, copies As Integer) As PrintDocument
        Dim lines = BuildLines(d)
        Dim doc As New CurrencyReceiptDocument(lines, d.InvoiceNo)
        If Not String.IsNullOrWhiteSpace(printerName) Then doc.PrinterSettings.PrinterName = printerName.Trim()
        doc.PrinterSettings.Copies = CShort(Math.Max(1, Math.Min(99, copies)))
        doc.DefaultPageSettings.Margins = New Margins(0, 0, 0, 0)
        Try
            ' Narrow paper (under 400 in PaperSize units) is treated as a roll. The content is
            ' measured once without drawing and a custom page is sized to it plus 40, so the
            ' receipt fits on a single page. Any failure here is swallowed and leaves the default
            ' paper size.
            If doc.DefaultPageSettings.PaperSize.Width < 400 Then
                Dim h As Single
                Using bmp As New Bitmap(1, 1), mg = Graphics.FromImage(bmp)
                    mg.PageUnit = GraphicsUnit.Display
                    DrawLines(mg, lines, 0, ReceiptMargin, ReceiptMargin, ReceiptWidth, Single.MaxValue, False, h)
                End Using
                doc.DefaultPageSettings.PaperSize = New PaperSize("Receipt", 292, CInt(h + 40))
            End If
        Catch
        End Try
        Return doc
    End Function

    ''' <summary>
    ''' Returns False only when no receipt data exists. printMode 0 just checks the data, 2 prints
    ''' straight to the printer, and any other value opens a preview dialog owned by owner.
    ''' </summary>
    Public Function TryPrintCurrencyReceipt(connectionString As String, invoiceNo As String, printMode As Integer, printerName As String, copies As Integer, owner As IWin32Window) As Boolean
        Dim d = LoadCurrencyReceiptData(connectionString, invoiceNo)
        If d Is Nothing Then Return False
        If printMode = 0 Then Return True
        Using doc = CreateDocument(d, printerName, copies)
            If printMode = 2 Then
                doc.Print()
            Else
                Using dlg As New PrintPreviewDialog With {.Document = doc, .Width = 520, .Height = 820,
                      .StartPosition = FormStartPosition.CenterParent, .Text = "ريسيت " & d.InvoiceNo}
                    dlg.PrintPreviewControl.Zoom = 1.0
                    dlg.ShowDialog(owner)
                End Using
            End If
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Builds a plain-text version where bold is marked by surrounding asterisks. Unlike the
    ''' printed layout, it has no subtotal line, uses a 24-hour day-first date, and can add
    ''' customer, server and footer lines. An empty company name is replaced by "Pharmacy".
    ''' </summary>
    Public Function BuildCurrencyReceiptText(d As CurrencyReceiptData, customerName As String, salesUser As String, footer As String) As String
        Dim sb As New StringBuilder
        Dim sep = "======================="
        Dim line = Sub(text As String) sb.AppendLine(text)
        Dim pair = Sub(en As String, ar As String, value As String, bold As Boolean)
                       Dim l = Label(d, en, ar)
                       line(If(bold, "*" & l & "* : " & value, l & " : " & value))
                   End Sub

        line("*" & If(d.CompanyName <> "", d.CompanyName, "Pharmacy") & "*")
        If Not String.IsNullOrWhiteSpace(customerName) Then pair("Customer", "العميل", customerName.Trim(), False)
        pair("Invoice", "رقم الفاتورة", d.InvoiceNo, True)
        pair("Date", "التاريخ", d.InvoiceDate.ToString("dd/MM/yyyy HH:mm", CultureInfo.InvariantCulture), False)
        line(sep)

        For Each it In d.Items
            Dim name As String
            Select Case d.Language
                Case CurrencyHelper.CurrencyReceiptLanguage.Arabic : name = it.NameAr
                Case CurrencyHelper.CurrencyReceiptLanguage.Both : name = If(String.Equals(it.NameAr, it.NameEn, StringComparison.OrdinalIgnoreCase), it.NameEn, it.NameEn & " / " & it.NameAr)
                Case Else : name = it.NameEn
            End Select
            Dim unit = If(d.Language = CurrencyHelper.CurrencyReceiptLanguage.Arabic, it.UnitAr, it.UnitEn)
            line("• " & name)
            line("   " & it.Qty.ToString("0.##") & " x " & unit & " = " & Money(it.TotalForeign, d.Symbol))
        Next
        line(sep)

        If d.DiscountForeign <> 0 Then pair("Discount", "الخصم", "-" & Money(d.DiscountForeign, d.Symbol), False)
        If d.ChargesForeign <> 0 Then pair("Other charges", "مصاريف", Money(d.ChargesForeign, d.Symbol), False)
        If Math.Abs(d.RoundingForeign) >= 0.01D Then pair("Rounding", "تقريب", Money(d.RoundingForeign, d.Symbol), False)
        pair("TOTAL", "الإجمالي", Money(d.ForeignTotal, d.Symbol), True)
        pair("Rate", "سعر الصرف", "1 " & d.CurrencyCode & " = " & d.Rate.ToString("0.00##") & " EGP", False)
        pair("Total in EGP", "الإجمالي بالجنيه", Money(d.NetEgp, "EGP"), False)
        For Each p In d.Tendered
            pair("Paid", "المدفوع", Money(p.Amount, p.Symbol), False)
        Next
        If d.ChangeAmount > 0 Then pair("Change", "الباقي", Money(d.ChangeAmount, d.ChangeSymbol), False)
        If Not String.IsNullOrWhiteSpace(salesUser) Then pair("Served by", "المسئول", salesUser.Trim(), False)

        line(Label(d, "Thank you - Get well soon", "شكراً لزيارتكم - ألف سلامة"))
        If Not String.IsNullOrWhiteSpace(footer) Then line(footer.Trim())
        ' The outer Trim removes the final line break left by AppendLine.
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Renders in two passes: the first measures the height on a throwaway 1x1 bitmap, and the
    ''' second draws onto a white bitmap of that height plus 12. The caller owns and must dispose
    ''' the returned Bitmap.
    ''' </summary>
    Public Function RenderCurrencyReceipt(d As CurrencyReceiptData) As Bitmap
        Dim lines = BuildLines(d)
        Dim h As Single
        Using bmp As New Bitmap(1, 1), g = Graphics.FromImage(bmp)
            DrawLines(g, lines, 0, ReceiptMargin, ReceiptMargin, ReceiptWidth, Single.MaxValue, False, h)
        End Using
        Dim result As New Bitmap(292, CInt(h + 12))
        Dim drawnY As Single
        Using g = Graphics.FromImage(result)
            g.Clear(Color.White)
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            DrawLines(g, lines, 0, ReceiptMargin, ReceiptMargin, ReceiptWidth, Single.MaxValue, True, drawnY)
        End Using
        Return result
    End Function

End Module
