' Fills the reorder grid's pricing, match and cart columns from a JSON result set kept in
' aumetLastResults, and keeps cart outcomes per product code in aumetCartStatus.
' ApplyAumetResultsCore repaints every row from those two stores, ClearAumetResults empties them,
' and the two callbacks feed them. The callbacks move themselves onto the UI thread before
' touching the grid. Rows are joined to results by the trimmed product code, ignoring case.
Imports Newtonsoft.Json.Linq

Partial Public Class frmSalesBasedReorder
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Required by the Windows Form Designer

#Region "Aumet pricing (Fenvizo tool)"

    ''' <summary>
    ''' Rows whose code has no item keep whatever they showed before. If several items share a code,
    ''' the last one wins.
    ''' </summary>
    Private Sub ApplyAumetResultsCore()
        If colAumetMatch Is Nothing OrElse aumetLastResults Is Nothing Then Exit Sub

        Dim items = TryCast(aumetLastResults("items"), JArray)
        If items Is Nothing Then Exit Sub

        ' Lookup is case-insensitive, so "ab12" and "AB12" resolve to the same item.
        Dim byCode As New Dictionary(Of String, JObject)(StringComparer.OrdinalIgnoreCase)
        For Each token In items
            Dim obj = TryCast(token, JObject)
            If obj IsNot Nothing Then byCode(obj.Value(Of String)("code")) = obj
        Next

        Dim matched As Integer = 0
        Dim review As Integer = 0
        Dim unknown As Integer = 0
        Dim noOffer As Integer = 0
        Dim totalCoverage As Decimal = 0

        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For

            Dim code As String = Convert.ToString(row.Cells("colProductCode").Value).Trim()
            Dim item As JObject = Nothing
            If Not byCode.TryGetValue(code, item) Then Continue For

            Dim matchState = item.Value(Of String)("matchState")
            Dim mc = row.Cells(colAumetMatch.Index)
            mc.Value = item.Value(Of String)("matchLabel")
            mc.ToolTipText = item.Value(Of String)("aumetName")
            ' Any state other than auto, confirmed or review, including a missing one, is tinted
            ' red and counted as unknown.
            Select Case matchState
                Case "auto", "confirmed"
                    mc.Style.BackColor = Color.FromArgb(220, 245, 230)
                    matched += 1
                Case "review"
                    mc.Style.BackColor = Color.FromArgb(255, 243, 205)
                    review += 1
                Case Else
                    mc.Style.BackColor = Color.FromArgb(253, 232, 230)
                    unknown += 1
            End Select

            Dim unitPrice = item.Value(Of Decimal?)("price")
            Dim lineTotal = item.Value(Of Decimal?)("total")
            Dim discount = item.Value(Of Decimal?)("discount")
            Dim minOrder = item.Value(Of Decimal?)("minOrder")
            Dim cheapest = item.Value(Of String)("cheapest")
            Dim distributor = item.Value(Of String)("distributor")

            ' When there is no distributor, the item's status text is shown in the supplier cell
            ' instead.
            row.Cells(colAumetSupplier.Index).Value =
                If(String.IsNullOrEmpty(distributor), item.Value(Of String)("status"), distributor)
            row.Cells(colAumetSupplier.Index).ToolTipText = cheapest

            ' With the "0.##" format, a discount of 15.5 shows as "15.5" and 10 shows as "10". The
            ' minimum order is shown as a whole number.
            row.Cells(colAumetDiscount.Index).Value = If(discount.HasValue, discount.Value.ToString("0.##"), "")
            row.Cells(colAumetPrice.Index).Value = If(unitPrice.HasValue, unitPrice.Value.ToString("0.00"), "")
            row.Cells(colAumetTotal.Index).Value = If(lineTotal.HasValue, lineTotal.Value.ToString("0.00"), "")
            row.Cells(colAumetMinOrder.Index).Value = If(minOrder.HasValue, minOrder.Value.ToString("0"), "")

            ' Only priced items add to the coverage total, and a missing line total adds 0.
            ' Matched items with no price are counted as having no offer.
            If unitPrice.HasValue Then
                totalCoverage += lineTotal.GetValueOrDefault()
                Dim cost As Decimal = 0
                ' The cost is parsed with the current culture. If parsing fails or the cost is not
                ' positive, the comparison cell is left blank.
                Decimal.TryParse(Convert.ToString(row.Cells("colPurchasePrice").Value), cost)
                Dim vsCostCell = row.Cells(colAumetVsCost.Index)
                If cost > 0 Then
                    ' For example, a price of 12.50 against a cost of 10.00 gives "+2.50" in red.
                    ' A price of 9.00 gives "-1.00" in green.
                    Dim diff = unitPrice.Value - cost
                    vsCostCell.Value = diff.ToString("+0.00;-0.00;0.00")
                    vsCostCell.Style.ForeColor = If(diff < 0, Color.SeaGreen,
                                                    If(diff > 0, Color.Firebrick, Color.Black))
                Else
                    vsCostCell.Value = ""
                End If
            Else
                If matchState = "auto" OrElse matchState = "confirmed" Then noOffer += 1
            End If

            Dim cartStatus As String = Nothing
            ' A stored cart outcome takes precedence over the item's own inCart count.
            If aumetCartStatus.TryGetValue(code, cartStatus) Then
                SetCartCell(row, cartStatus)
            ElseIf item.Value(Of Decimal?)("inCart").GetValueOrDefault() > 0 Then
                SetCartCell(row, "في الكارت")
            End If
        Next

        lblAumetSummary.Text = String.Format(
            "مطابق {0} · مراجعة {1} · غير معرّف {2} · بدون عروض {3} · الإجمالي {4:N2} ج",
            matched, review, unknown, noOffer, totalCoverage)
    End Sub

    ''' Drop the Aumet coverage (match + pricing + cart status) from the visible
    ''' rows. The Last Order column is history and is deliberately left alone.
    Private Sub ClearAumetResults()
        ' Both stores are cleared even when the grid columns do not exist yet.
        aumetLastResults = Nothing
        aumetCartStatus.Clear()

        If colAumetMatch Is Nothing Then Exit Sub
        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For
            ' Only the background is reset here. Cell tooltips and the comparison cell's text
            ' colour keep their previous values.
            For Each col In AumetColumns()
                If col Is colAumetLastOrder Then Continue For
                row.Cells(col.Index).Value = ""
                row.Cells(col.Index).Style.BackColor = Color.Empty
            Next
        Next
        lblAumetSummary.Text = "جاري المطابقة والتسعير في الأداة…"
    End Sub

    ''' Cart cell with a light tint so a blocked / pending add reads at a glance.
    Private Sub SetCartCell(row As DataGridViewRow, text As String)
        Dim cell = row.Cells(colAumetCart.Index)
        cell.Value = text
        ' Three texts count as success and get green. The in-progress text gets blue, and anything
        ' else is treated as a failure and gets red.
        If text = "تمت الإضافة" OrElse text = "في الكارت" OrElse text = "موجود بالفعل" Then
            cell.Style.BackColor = Color.FromArgb(220, 245, 230)
        ElseIf text = "جاري الإضافة…" Then
            cell.Style.BackColor = Color.FromArgb(232, 240, 251)
        Else
            cell.Style.BackColor = Color.FromArgb(253, 232, 230)
        End If
    End Sub

    ''' Marshals to the UI thread, stores the cart outcome per code and re-applies
    ''' the last comparison.
    Private Sub OnAumetCartStatus(json As JObject)
        ' BeginInvoke queues the call, so the disposed check runs again once the call reaches the
        ' UI thread.
        If Me.IsDisposed Then Exit Sub
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of JObject)(AddressOf OnAumetCartStatus), json)
            Exit Sub
        End If

        Dim items = TryCast(json("items"), JArray)
        If items Is Nothing Then Exit Sub

        ' A later attempt must not downgrade an earlier success for the same
        ' code (two source rows sharing one code, one already in the cart).
        Dim fresh As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each token In items
            Dim code As String = token.Value(Of String)("code")
            Dim status As String = token.Value(Of String)("status")
            ' Within one batch, the first status for a code is kept unless a later one is the
            ' success text. Across batches, the merge below simply overwrites each code.
            If fresh.ContainsKey(code) AndAlso status <> "تمت الإضافة" Then Continue For
            fresh(code) = status
        Next

        For Each kv In fresh
            aumetCartStatus(kv.Key) = kv.Value
        Next

        ' This repaint exits early when there are no stored results. The loop below still shows
        ' cart outcomes in that case.
        ApplyAumetResultsCore()

        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For
            Dim code As String = Convert.ToString(row.Cells("colProductCode").Value).Trim()
            Dim status As String = Nothing
            If aumetCartStatus.TryGetValue(code, status) Then
                SetCartCell(row, status)
            End If
        Next
    End Sub

    ''' Reports the outcome of recording the cart as a purchase order and offers
    ''' to open the cart.
    Private Sub OnAumetOrderRecorded(result As FenvizoAumetOrderResult)
        ' Same marshal pattern as OnAumetCartStatus.
        If Me.IsDisposed Then Exit Sub
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of FenvizoAumetOrderResult)(AddressOf OnAumetOrderRecorded), result)
            Exit Sub
        End If

        ' On failure, the message says the items were added to the cart but could not be recorded
        ' as a purchase order.
        If Not result.Success Then
            MessageBox.Show("الأصناف اتضافت للكارت، بس تعذر تسجيلها في طلبات الشراء:" &
                            vbCrLf & result.ErrorMessage, "أوميت",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' A duplicate result is ignored silently, so no second dialog appears.
        If result.Duplicate Then Exit Sub

        ' An OrderId of 0 means no line was added. The user is pointed to the cart column for the
        ' reason behind each row.
        If result.OrderId = 0 Then
            MessageBox.Show(String.Format(
                "مفيش ولا صنف من الـ {0} اتضاف لكارت أوميت. شوف عمود ""الكارت"" لسبب كل صنف.",
                result.LineCount), "أوميت",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Tracking is applied only after a real order exists, and before the summary dialog is
        ' shown.
        ApplyAumetTracking()

        Dim detail As String = String.Format(
            "تمت إضافة {0} من {1} صنف لكارت أوميت (إجمالي حوالي {2:N2} ج).",
            result.AddedCount, result.LineCount, result.EstimatedTotal)
        ' The short-quantity line is added only when the supplier had less stock than requested
        ' for some items.
        If result.ShortCount > 0 Then
            detail &= vbCrLf & String.Format(
                "{0} صنف الكمية المتاحة عند المورد أقل من المطلوب، والناقص متسجل.",
                result.ShortCount)
        End If
        detail &= vbCrLf & vbCrLf & String.Format(
            "اتسجل في ""طلبات الشراء"" برقم {0} وهنتابع وصوله للصيدلية.", result.Reference) &
            vbCrLf & vbCrLf & "تفتح الكارت في أوميت دلوقتي عشان تأكد الشراء؟"

        ' Answering Yes opens the cart page so the purchase can be confirmed.
        If MessageBox.Show(detail, "أوميت",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
            OpenAumetCartPage()
        End If
    End Sub

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are disposed only on explicit disposal, and the base class is always
            ' reached through Finally.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
