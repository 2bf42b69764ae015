' Prints a cash-drawer handover receipt for a point-of-sale shift and offers helpers for picking a
' printer and deciding whether to print. PrintPosShiftReceipt turns the shift summary into receipt
' rows with BuildShiftReceiptRows, sets up an 80 mm-wide PrintDocument and draws everything in
' DrawShiftReceipt. DrawShiftReceipt lays out sections from top to bottom with a running y
' coordinate. DrawInfoRow returns the next y, so each call must receive the value returned by the
' one before it.
Imports System.Drawing.Printing

Public Module PosShiftPrintHelper
    ''' <summary>
    ''' Holds one line of the breakdown table as display text. The two flags choose the row's fill,
    ''' height and font when it is drawn.
    ''' </summary>
    Private Class ShiftReceiptRow
        Public Property Movement As String = ""
        Public Property Amount As String = ""
        Public Property IsSeparator As Boolean
        Public Property IsTotal As Boolean
    End Class

    ''' <summary>
    ''' Builds a one-column table of the names of installed printers. Any exception is swallowed, so
    ''' the caller gets an empty table, or a partly filled one, instead of an error.
    ''' </summary>
    Public Function GetInstalledPrintersTable() As DataTable
        Dim printers As New DataTable
        printers.Columns.Add("PrinterName", GetType(String))

        Try
            For Each printerName As String In PrinterSettings.InstalledPrinters
                Dim row As DataRow = printers.NewRow()
                row("PrinterName") = printerName
                printers.Rows.Add(row)
            Next
        Catch
        End Try

        Return printers
    End Function

    ''' <summary>
    ''' Maps the stored print mode to a yes/no decision. Mode 2 always prints, mode 1 asks the user
    ''' with a dialog owned by askOwner, and any other value never prints.
    ''' </summary>
    Public Function ResolveShiftClosePrintMode(askOwner As IWin32Window) As Boolean
        Select Case AppRuntimeSettings.GetShiftClosePrintMode()
            Case 2
                Return True
            Case 1
                Return MessageBox.Show(askOwner, "هل تريد طباعة تفاصيل تسليم الدرج الآن؟", "طباعة تسليم الدرج", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns True once Print has been called, and False for a missing summary or any exception.
    ''' That includes a Nothing printerName, whose Trim throws inside the Try.
    ''' </summary>
    Public Function PrintPosShiftReceipt(summary As PosShiftHelper.PosShiftSummary,
                                         recipientName As String,
                                         notes As String,
                                         printerName As String) As Boolean
        If summary Is Nothing Then
            Return False
        End If

        Try
            Dim shiftRows = BuildShiftReceiptRows(summary)
            Dim printDoc As New PrintDocument()
            ' The print time is captured once, before printing starts, so the time on the receipt
            ' is the moment the job was built and not the moment the page handler runs.
            Dim printedAt As DateTime = DateTime.Now

            ' A blank printer name leaves the system default printer in place.
            If printerName.Trim() <> "" Then
                printDoc.PrinterSettings.PrinterName = printerName.Trim()
            End If

            printDoc.DefaultPageSettings.Margins = New Margins(8, 8, 8, 8)
            ' PaperSize works in hundredths of an inch, so the page is 3.15 in wide and 20 in
            ' tall. With 8-unit margins, the drawable width is 315 - 16 = 299.
            printDoc.DefaultPageSettings.PaperSize = New PaperSize("Receipt80", 315, 2000)

            ' The handler runs during Print. It draws the whole receipt on one page and then sets
            ' HasMorePages to False.
            AddHandler printDoc.PrintPage,
                Sub(sender, e)
                    DrawShiftReceipt(e, summary, shiftRows, recipientName, notes, printedAt)
                    e.HasMorePages = False
                End Sub

            printDoc.Print()
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the title, the info rows, the breakdown table, the cash totals, optional notes and the
    ''' print time, in that order. It advances y after each block, so reordering blocks moves them
    ''' on the page without causing overlap.
    ''' </summary>
    Private Sub DrawShiftReceipt(e As PrintPageEventArgs,
                                 summary As PosShiftHelper.PosShiftSummary,
                                 shiftRows As List(Of ShiftReceiptRow),
                                 recipientName As String,
                                 notes As String,
                                 printedAt As DateTime)
        Dim g = e.Graphics
        Dim b = CType(e.MarginBounds, RectangleF)
        Dim x = b.Left
        Dim y = b.Top
        Dim w = b.Width

        Dim rtlFar As New StringFormat(StringFormatFlags.DirectionRightToLeft) With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
        Dim rtlCenter As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
        Dim centerFormat As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}

        ' All fonts, pens and brushes are disposed when the Using block ends, so they must not be
        ' kept beyond this call.
        Using titleFont As New Font("Tahoma", 11, FontStyle.Bold),
              labelFont As New Font("Tahoma", 8.5F, FontStyle.Bold),
              normalFont As New Font("Tahoma", 8, FontStyle.Regular),
              totalFont As New Font("Tahoma", 8.5F, FontStyle.Bold),
              borderPen As New Pen(Color.Gray),
              brushTitle As New SolidBrush(Color.FromArgb(46, 84, 84)),
              brushHeader As New SolidBrush(Color.LightSteelBlue),
              brushTotal As New SolidBrush(Color.LemonChiffon),
              brushSeparator As New SolidBrush(Color.Gainsboro),
              brushNotes As New SolidBrush(Color.Gainsboro),
              brushWhite As New SolidBrush(Color.White)

            Dim titleRect As New RectangleF(x, y, w, 28)
            g.FillRectangle(brushTitle, titleRect)
            g.DrawRectangle(Pens.Gray, Rectangle.Round(titleRect))
            g.DrawString("تسليم درج نقطة البيع", titleFont, brushWhite, titleRect, rtlCenter)
            y += 34

            Dim shiftIdText = summary.ShiftID.ToString()
            Dim openedAtText = FormatShiftDate(summary.OpenedAt)
            ' An open shift with no ClosedAt shows the current time as its end.
            Dim closedAtText = FormatShiftDate(If(summary.ClosedAt.HasValue, summary.ClosedAt.Value, DateTime.Now))
            ' The handing-over name prefers ClosedByUserName and falls back to OpenedByUserName
            ' when that is blank.
            Dim openedByText = If(summary.ClosedByUserName, "").Trim()

            If openedByText = "" Then
                openedByText = If(summary.OpenedByUserName, "").Trim()
            End If

            ' The receiver stored on the summary wins. The recipientName argument is used only
            ' when the summary has none.
            Dim receiverText = If(summary.RecipientUserName, "").Trim()

            If receiverText = "" Then
                receiverText = If(recipientName, "").Trim()
            End If

            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "رقم تسليم الدرج", shiftIdText)
            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "نقطة البيع", If(summary.CashPointName, "").Trim())
            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "فترة الشيفت من", openedAtText)
            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "إلى", closedAtText)
            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "المسلم", openedByText)
            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "المستلم", receiverText)

            ' The destination row is drawn only when an account name is present, so every later
            ' section moves up by one row when it is absent.
            If If(summary.DestinationAccountName, "").Trim() <> "" Then
                y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "تم التحويل إلى", summary.DestinationAccountName.Trim())
            End If

            y += 6

            Dim sectionRect As New RectangleF(x, y, w, 26)
            g.FillRectangle(brushTitle, sectionRect)
            g.DrawRectangle(Pens.Gray, Rectangle.Round(sectionRect))
            g.DrawString("تفاصيل الدرج", labelFont, brushWhite, sectionRect, rtlCenter)
            y += 26

            ' The amount column is the leftmost 95 units and the movement text takes the rest. At
            ' a width of 299, that gives 204.
            Dim movementWidth As Single = w - 95
            Dim amountWidth As Single = 95

            Dim headerRect As New RectangleF(x, y, w, 22)
            g.FillRectangle(brushHeader, headerRect)
            g.DrawRectangle(Pens.Gray, Rectangle.Round(headerRect))
            g.DrawLine(Pens.Gray, x + amountWidth, y, x + amountWidth, y + 22)
            g.DrawString("القيمة", totalFont, Brushes.Black, New RectangleF(x, y, amountWidth, 22), rtlCenter)
            g.DrawString("الحركة", totalFont, Brushes.Black, New RectangleF(x + amountWidth, y, movementWidth, 22), rtlCenter)
            y += 22

            For Each row In shiftRows
                ' Separators are fixed at 14 units high. Other rows are at least 21 units, or grow
                ' to the wrapped text height plus 4. For example, text measuring 30 high gives a
                ' row 34 high.
                Dim rowHeight As Single = If(row.IsSeparator, 14, 21)

                If Not row.IsSeparator Then
                    rowHeight = Math.Max(rowHeight, g.MeasureString(row.Movement, If(row.IsTotal, totalFont, normalFont), CInt(movementWidth - 8), rtlFar).Height + 4)
                End If

                Dim rowRect As New RectangleF(x, y, w, rowHeight)

                ' If a row is marked as both a separator and a total, the separator fill and
                ' height win, but the bold font is still used for its text.
                If row.IsSeparator Then
                    g.FillRectangle(brushSeparator, rowRect)
                ElseIf row.IsTotal Then
                    g.FillRectangle(brushTotal, rowRect)
                Else
                    g.FillRectangle(Brushes.White, rowRect)
                End If

                g.DrawRectangle(borderPen, Rectangle.Round(rowRect))
                g.DrawLine(borderPen, x + amountWidth, y, x + amountWidth, y + rowHeight)
                g.DrawString(row.Amount, If(row.IsTotal, totalFont, normalFont), Brushes.Black, New RectangleF(x, y, amountWidth, rowHeight), centerFormat)
                g.DrawString(row.Movement, If(row.IsTotal, totalFont, normalFont), Brushes.Black, New RectangleF(x + amountWidth + 4, y, movementWidth - 8, rowHeight), rtlFar)
                y += rowHeight
            Next

            y += 6
            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "النقدية بالدرج", summary.ActualCash.ToString("0.00"))
            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "تحويل مبلغ", summary.TransferAmount.ToString("0.00"))
            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "الباقي", summary.RemainingAmount.ToString("0.00"))
            ' The difference is shown with an explicit sign, unlike the three amounts above it.
            y = DrawInfoRow(g, normalFont, totalFont, borderPen, rtlFar, x, y, w, "الفرق", FormatSignedAmount(summary.DifferenceAmount))

            ' Notes passed by the caller take priority. The summary's stored notes are used only
            ' when the caller passed none.
            notes = If(notes, "").Trim()
            If notes = "" Then
                notes = If(summary.Notes, "").Trim()
            End If

            If notes <> "" Then
                y += 6

                Dim notesHeaderRect As New RectangleF(x, y, w, 22)
                g.FillRectangle(brushNotes, notesHeaderRect)
                g.DrawRectangle(Pens.Gray, Rectangle.Round(notesHeaderRect))
                g.DrawString("ملاحظات", labelFont, Brushes.Black, notesHeaderRect, rtlCenter)
                y += 22

                Dim notesRectHeight As Single = Math.Max(28.0F, g.MeasureString(notes, normalFont, CInt(w - 10), rtlFar).Height + 10)
                Dim notesRect As New RectangleF(x, y, w, notesRectHeight)
                g.FillRectangle(Brushes.White, notesRect)
                g.DrawRectangle(Pens.Gray, Rectangle.Round(notesRect))
                g.DrawString(notes, normalFont, Brushes.Black, New RectangleF(x + 5, y + 4, w - 10, notesRectHeight - 8), rtlFar)
                y += notesRectHeight
            End If

            y += 8
            g.DrawString("وقت الطباعة: " & printedAt.ToString("dd/MM/yyyy hh:mm tt"), normalFont, Brushes.Black, New RectangleF(x, y, w, 20), rtlCenter)
        End Using
    End Sub

    ''' <summary>
    ''' Draws one label/value row, with the label in a dark box on the right 95 units and the value
    ''' in the remaining left part. Returns y + 24: the 22-unit row plus a 2-unit gap.
    ''' </summary>
    Private Function DrawInfoRow(g As Graphics,
                                 regularFont As Font,
                                 boldFont As Font,
                                 borderPen As Pen,
                                 rtlFar As StringFormat,
                                 x As Single,
                                 y As Single,
                                 width As Single,
                                 labelText As String,
                                 valueText As String) As Single
        Dim valueWidth As Single = 95
        Dim labelWidth As Single = width - valueWidth
        Dim rowHeight As Single = 22
        Dim labelRect As New RectangleF(x + labelWidth, y, valueWidth, rowHeight)
        Dim valueRect As New RectangleF(x, y, labelWidth, rowHeight)

        Using brushHeader As New SolidBrush(Color.FromArgb(46, 84, 84))
            g.FillRectangle(brushHeader, labelRect)
            g.FillRectangle(Brushes.White, valueRect)
            g.DrawRectangle(borderPen, Rectangle.Round(labelRect))
            g.DrawRectangle(borderPen, Rectangle.Round(valueRect))
            g.DrawString(labelText & " :", boldFont, Brushes.White, labelRect, rtlFar)
            g.DrawString(If(valueText, "").Trim(), regularFont, Brushes.Black, New RectangleF(valueRect.X + 5, valueRect.Y, valueRect.Width - 10, valueRect.Height), rtlFar)
        End Using

        Return y + rowHeight + 2
    End Function

    ''' <summary>
    ''' Converts the breakdown table for the summary into receipt rows in table order. If no table
    ''' is returned, it gives an empty list, and the receipt then shows only the column header.
    ''' </summary>
    Private Function BuildShiftReceiptRows(summary As PosShiftHelper.PosShiftSummary) As List(Of ShiftReceiptRow)
        Dim shiftRows As New List(Of ShiftReceiptRow)
        Dim shiftTable = PosShiftHelper.GetPosShiftBreakdownRows(summary)

        If shiftTable Is Nothing Then
            Return shiftRows
        End If

        For Each row As DataRow In shiftTable.Rows
            Dim movement = Convert.ToString(row("Movement")).Trim()
            Dim amount = Convert.ToString(row("Amount")).Trim()
            shiftRows.Add(New ShiftReceiptRow With {
                .Movement = movement,
                .Amount = amount,
                .IsSeparator = movement.StartsWith("-"),
                .IsTotal = movement.Contains("إجمالي")
            })
        Next

        Return shiftRows
    End Function

    Private Function FormatShiftDate(value As DateTime) As String
        ' Comparing with Nothing tests for the default DateTime, so an unset date prints as an
        ' empty string.
        If value = Nothing Then
            Return ""
        End If

        Return value.ToString("dd/MM/yyyy hh:mm tt")
    End Function

    ''' <summary>
    ''' Rounds to two decimals and then adds a sign. For example, 12.5 gives "+12.50" and -3 gives
    ''' "-3.00". A value such as -0.004 rounds to zero and prints "+0.00".
    ''' </summary>
    Private Function FormatSignedAmount(value As Decimal) As String
        Dim normalized As Decimal = Math.Round(value, 2)

        If normalized > 0 Then
            Return "+" & normalized.ToString("0.00")
        ElseIf normalized < 0 Then
            Return normalized.ToString("0.00")
        End If

        Return "+0.00"
    End Function
End Module
