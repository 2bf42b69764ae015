' Three grid handlers drive an add-to-cart flow for the reorder grid. SendToAumetNative snapshots
' the checked products, checks login readiness, clears old results, records tracking and awaits
' AumetNativeRunner.RunAsync. After a run, OnAumetCellDoubleClick lets the user confirm or exclude
' each product's match through AumetMatchPicker. ConfirmAumetCart collects the selected priced
' rows and asks for confirmation. It then hands their codes to the runner when the runner holds
' results, or to FenvizoAumetOrders.QueueAddToCart otherwise. Each handler refuses to act while
' AumetNativeRunner.IsRunning is true, because the runner is shared state.
Imports Newtonsoft.Json

Partial Public Class frmSalesBasedReorder
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' ── Native App: Aumet add-to-cart step ──────────────────────────────────
    ' Hands the user-selected products to the AumetNativeRunner.
    Private Async Sub SendToAumetNative(sender As Object, e As EventArgs)
        If AumetNativeRunner.IsRunning Then
            MessageBox.Show("فيه شغل أوميت شغال دلوقتي. تقدر توقفه من شريط التقدّم.",
                            "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Snapshot the user's checkbox selection from the local grid.
        Dim selectedProducts As List(Of AumetBulkOrderProductInfo)
        ' LoadSelectedOnlineOrderProducts may throw; its message is shown and the send is
        ' abandoned before any state changes.
        Try
            selectedProducts = LoadSelectedOnlineOrderProducts()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        If selectedProducts.Count = 0 Then
            MessageBox.Show("حدد أصنافًا أولاً من علامة الاختيار.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Readiness is recomputed on every send and stored in the form field before the status
        ' refresh; only the "no_login" value blocks the send here.
        aumetReadiness = ComputeAumetReadiness()
        UpdateAumetStatus()

        If aumetReadiness = "no_login" Then
            MessageBox.Show("اكتب موبايل وباسورد أوميت في شاشة إعدادات أوميت في البرنامج الأول.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Old results are cleared before tracking and running, so the grid reflects only this run.
        ClearAumetResults()
        FenvizoAumetOrders.Track(selectedProducts, Nothing)

        Await AumetNativeRunner.RunAsync(selectedProducts)
    End Sub

    ' After a run, the user clicks a row's match cell to see every Aumet result
    ' for that product and pick the right one — or mark the product "not
    ' available", which excludes it from the order.
    Private Async Sub OnAumetCellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
        ' Header clicks arrive with RowIndex -1, and colAumetMatch is Nothing until the match
        ' columns exist; only the match and supplier columns open the picker.
        If e.RowIndex < 0 OrElse colAumetMatch Is Nothing Then Return
        If e.ColumnIndex <> colAumetMatch.Index AndAlso e.ColumnIndex <> colAumetSupplier.Index Then Return
        Dim gridRow = dgvReorder.Rows(e.RowIndex)
        Dim productCode = Convert.ToString(gridRow.Cells("colProductCode").Value).Trim()
        ' ItemFor returns Nothing for a product code that no run has processed.
        Dim item = AumetNativeRunner.ItemFor(productCode)
        If item Is Nothing Then
            MessageBox.Show("ابعت الصنف لأوميت الأول (""إرسال المحدد للأداة"").", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If AumetNativeRunner.IsRunning Then
            MessageBox.Show("استنى لما شغل أوميت الحالي يخلص.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using picker As New AumetMatchPicker(productCode, item.DisplayName, item.Product.Price)
            If picker.ShowDialog(Me) <> DialogResult.OK Then Return
            ' MarkExcluded wins over any picked candidate; a Nothing choice tells
            ' ConfirmMatchAsync to exclude the product.
            Dim choice As AumetScoredCandidate = If(picker.MarkExcluded, Nothing, picker.Choice)
            Await AumetNativeRunner.ConfirmMatchAsync(productCode, choice)
        End Using
    End Sub

    ' Adds the confirmed, exact-priced Aumet products to the signed-in Aumet
    ' account cart. This still does not place the supplier order.
    Private Async Sub ConfirmAumetCart(sender As Object, e As EventArgs)
        ' HasResults is read once and reused when choosing the cart path, so the path always
        ' matches the check made here.
        Dim hasResults = AumetNativeRunner.HasResults

        If AumetNativeRunner.IsRunning Then
            MessageBox.Show("استنى لما شغل أوميت الحالي يخلص.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Without runner results, the queued path is allowed only when the bridge reports the tool
        ' is connected.
        If Not hasResults AndAlso Not FenvizoAumetBridge.IsToolConnected Then
            MessageBox.Show("دوس ""إرسال المحدد للأداة"" الأول واستنى لحد ما الأسعار تظهر.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim productCodes As New List(Of String)
        Dim totalValue As Decimal = 0
        Dim skippedNoPrice As Integer = 0
        Dim alreadyPendingNames As New List(Of String)

        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For

            Dim isSelected As Boolean = False
            ' A null or unparsable checkbox value counts as unselected.
            If row.Cells("colSelect").Value IsNot Nothing Then
                Boolean.TryParse(row.Cells("colSelect").Value.ToString(), isSelected)
            End If
            If Not isSelected Then Continue For

            Dim priceText = Convert.ToString(row.Cells(colAumetPrice.Index).Value)
            ' An empty price counts as unpriced. For example, 5 checked rows with 2 unpriced yield
            ' 3 codes, and the message notes 2 skipped.
            If priceText = "" Then
                skippedNoPrice += 1
                Continue For
            End If

            productCodes.Add(Convert.ToString(row.Cells("colProductCode").Value).Trim())

            Dim rowTotal As Decimal = 0
            ' An unparsable total adds 0 instead of failing the whole sum.
            Decimal.TryParse(Convert.ToString(row.Cells(colAumetTotal.Index).Value), rowTotal)
            totalValue += rowTotal

            ' Val reads only a leading number, so a non-numeric ID becomes 0.
            Dim pId As Integer = CInt(Val(Convert.ToString(row.Cells("colProductID").Value)))
            Dim track As FenvizoTrackedLine = Nothing
            ' Rows whose tracked line is still pending or partial are only listed as a warning;
            ' they are still added to the cart.
            If aumetTracking.TryGetValue(pId, track) AndAlso
               (track.State = "pending" OrElse track.State = "partial") Then
                alreadyPendingNames.Add(Convert.ToString(row.Cells("colProductName").Value).Trim())
            End If
        Next

        If productCodes.Count = 0 Then
            MessageBox.Show("مفيش أصناف محددة ليها سعر من أوميت.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim confirmMessage As String =
            String.Format("هيتضاف {0} صنف لكارت أوميت بإجمالي حوالي {1:N2} جنيه.", productCodes.Count, totalValue)
        If skippedNoPrice > 0 Then
            confirmMessage &= vbCrLf & String.Format("({0} صنف محدد مالوش سعر من أوميت وهيتساب.)", skippedNoPrice)
        End If
        If alreadyPendingNames.Count > 0 Then
            ' At most 8 names are listed. With 11 pending rows, the count shows 11, followed by 8
            ' names and an ellipsis line.
            confirmMessage &= vbCrLf & vbCrLf & String.Format("تنبيه: {0} صنف ليهم طلب أوميت سابق لسه ما وصلش:", alreadyPendingNames.Count) & vbCrLf &
                               String.Join(vbCrLf, From n In alreadyPendingNames.Take(8) Select "• " & n) &
                               If(alreadyPendingNames.Count > 8, vbCrLf & "…", "")
        End If
        confirmMessage &= vbCrLf & vbCrLf & "الأداة مش هتعمل أوردر. إنت اللي هتأكد الشراء من صفحة الكارت في أوميت." & vbCrLf & "متابعة؟"

        ' Any answer other than Yes cancels before any cell is changed.
        If MessageBox.Show(confirmMessage, "تأكيد الإضافة لكارت أوميت", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        ' Visual feedback only.
        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For
            ' Matching is by product code, so every grid row that shares a sent code is marked.
            If productCodes.Contains(Convert.ToString(row.Cells("colProductCode").Value).Trim()) Then
                SetCartCell(row, "جاري الإضافة…")
            End If
        Next

        ' Runner results take priority; the queue is used only when this run has no results.
        If hasResults Then
            Await AumetNativeRunner.AddToCartAsync(productCodes)
            Return
        End If

        FenvizoAumetOrders.QueueAddToCart(productCodes)
    End Sub

End Class

''' <summary>
''' Lowercase snake_case property names are kept as they are. Strings default to empty, and
''' selling_price is nullable, so a missing price differs from zero.
''' </summary>
Public Class PurchaseOrderItemSnapshot
    Public Property code As String = ""
    Public Property name As String = ""
    Public Property quantity As Decimal
    Public Property unit As String = ""
    Public Property selling_price As Nullable(Of Decimal)
    Public Property product_type As String = ""
    Public Property barcode As String = ""
    Public Property manufacturer As String = ""
End Class
