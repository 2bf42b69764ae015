' Builds a dialog where the cashier picks the invoice currency, enters amounts tendered in each
' listed currency and in EGP, and chooses the change currency and the receipt language. When the
' form is shown, the first currency is selected, which runs InvoiceCurrencyChanged. That method
' reprices the net through the caller's callback, fills the labels and prefills the matching
' tender box. Recalculate then parses every box and asks CurrencySaleHelper.BuildCurrencySalePlan
' for a plan. A valid result is stored in Plan and enables OK, so the caller reads Plan after the
' dialog returns OK.
Imports System.Globalization

''' <summary>
''' اختيار عملة الفاتورة + العملات التي دفعها العميل + عملة الباقي، ثم
''' الصافي يعاد احتسابه حسب عملة الفاتورة المختارة.
''' </summary>
Partial Public Class frmCurrencyPayment

    ''' <summary>
    ''' Combo item order follows this list, so an index into cmbInvoiceCurrency is also an index
    ''' here.
    ''' </summary>
    Private ReadOnly _currencies As List(Of CurrencyHelper.CurrencyInfo)
    ''' <summary>
    ''' Called with the selected currency; it returns the net in EGP for that currency, which the
    ''' form keeps in _netEgp.
    ''' </summary>
    Private ReadOnly _repriceFor As Func(Of CurrencyHelper.CurrencyInfo, Decimal)
    ''' <summary>
    ''' Net in EGP for the current invoice currency; it is refreshed on every currency change and
    ''' passed to the plan builder.
    ''' </summary>
    Private _netEgp As Decimal
    ''' <summary>
    ''' Set while InvoiceCurrencyChanged rewrites controls, so that the TextChanged and
    ''' SelectedIndexChanged handlers do not recalculate on half-updated state.
    ''' </summary>
    Private _busy As Boolean

    ''' <summary>الخطة المعتمدة (تُقرأ بعد الحفظ).</summary>
    Public Property Plan As CurrencySaleHelper.CurrencySalePlan

    Private ReadOnly _settings As CurrencyHelper.CurrencySettingsInfo

    Public Sub New(currencies As List(Of CurrencyHelper.CurrencyInfo),
                   settings As CurrencyHelper.CurrencySettingsInfo,
                   repriceFor As Func(Of CurrencyHelper.CurrencyInfo, Decimal))
        _currencies = currencies
        ' A null settings argument is replaced by a default instance, so later reads of _settings
        ' need no null check.
        _settings = If(settings, New CurrencyHelper.CurrencySettingsInfo())
        _repriceFor = repriceFor

        ' ✅ RTL وخط عربي للفورم + كل الكونترولات.
        Me.Text = "الدفع بعملة أجنبية"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 10)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AutoSize = False
        Me.ClientSize = New Size(600, 640)
        Me.KeyPreview = True

        Dim tlp As New TableLayoutPanel() With {.AutoSize = True, .ColumnCount = 2, .Padding = New Padding(12), .Dock = DockStyle.Top}
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150))
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Appends a caption and control pair as a new row, with the caption in the fixed 150-pixel
        ' column and the control in the stretching column.
        Dim AddRow = Sub(caption As String, c As Control)
                         Dim r = tlp.RowCount
                         tlp.RowCount += 1
                         tlp.Controls.Add(New Label() With {.Text = caption, .AutoSize = True, .Margin = New Padding(3, 8, 10, 0)}, 0, r)
                         tlp.Controls.Add(c, 1, r)
                     End Sub

        For Each ci In currencies
            cmbInvoiceCurrency.Items.Add(ci.CurrencyCode & " - " & ci.NameAr)
        Next
        AddRow("عملة الفاتورة:", cmbInvoiceCurrency)
        AddRow("الصافي بالجنيه:", lblNet)
        AddRow("المطلوب:", lblForeignTotal)

        Dim lblTender As New Label() With {.Text = "المدفوع", .AutoSize = True, .Font = New Font("Tahoma", 10, FontStyle.Bold), .Margin = New Padding(3, 14, 3, 4)}
        tlp.RowCount += 1
        tlp.Controls.Add(lblTender, 0, tlp.RowCount - 1)
        For Each ci In currencies
            Dim box As New TextBox() With {.Width = 160, .Font = New Font("Tahoma", 12, FontStyle.Bold), .TextAlign = HorizontalAlignment.Center}
            ' Boxes are keyed by currency code, and the same key becomes the tender dictionary key
            ' in Recalculate.
            tenderBoxes(ci.CurrencyCode) = box
            AddRow(ci.CurrencyCode & " (" & ci.Symbol & "):", box)
            AddHandler box.TextChanged, Sub() Recalculate()
        Next
        Dim egpBox As New TextBox() With {.Width = 160, .Font = New Font("Tahoma", 12, FontStyle.Bold), .TextAlign = HorizontalAlignment.Center}
        ' The local-currency box uses the fixed key "EGP", which Recalculate also uses for its
        ' error text and the change default.
        tenderBoxes("EGP") = egpBox
        AddRow("جنيه:", egpBox)
        AddHandler egpBox.TextChanged, Sub() Recalculate()

        cmbChange.Items.Add("جنيه")
        For Each ci In currencies
            cmbChange.Items.Add(ci.CurrencyCode)
        Next
        ' Index 0 is always the local currency, and Recalculate maps any index of 0 or less to
        ' "EGP".
        cmbChange.SelectedIndex = 0
        AddRow("الباقي بـ:", cmbChange)
        AddHandler cmbChange.SelectedIndexChanged, Sub() Recalculate()

        cmbReceiptLanguage.Items.AddRange(New Object() {"عربي", "English", "عربي + English"})
        cmbReceiptLanguage.SelectedIndex = 1
        AddRow("لغة الريسيت:", cmbReceiptLanguage)
        AddHandler cmbReceiptLanguage.SelectedIndexChanged, Sub() Recalculate()

        ' النتيجة + الأزرار
        Dim pnl As New Panel() With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(14, 4, 14, 8)}
        pnl.Controls.Add(lblResult)
        Dim btnCancel As New Button() With {.Text = "إلغاء", .Width = 100, .Height = 38, .DialogResult = DialogResult.Cancel}
        Dim flp As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(12, 0, 12, 12)}
        flp.Controls.AddRange(New Control() {btnOk, btnCancel})

        Me.Controls.Add(flp)
        Me.Controls.Add(pnl)
        Me.Controls.Add(tlp)
        ' ✅ حجم تلقائي مضبوط مع أعلى الفورم داخل المساحة المتاحة على الشاشة.
        AddHandler Me.Load,
            Sub()
                ' نقيس المحتوى عند العرض الحالي للفورم.
                Dim contentH = tlp.GetPreferredSize(New Size(Me.ClientSize.Width, 0)).Height +
                               Math.Max(70, pnl.GetPreferredSize(New Size(Me.ClientSize.Width, 0)).Height) +
                               flp.GetPreferredSize(New Size(Me.ClientSize.Width, 0)).Height + 20
                Dim h = Math.Min(contentH,
                                 System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height - 60)
                Me.ClientSize = New Size(600, h)
            End Sub

        Me.CancelButton = btnCancel
        Me.AcceptButton = btnOk
        AddHandler cmbInvoiceCurrency.SelectedIndexChanged, Sub() InvoiceCurrencyChanged()
        AddHandler btnOk.Click,
            Sub()
                ' OK closes the dialog only when Recalculate has produced a plan, so a stale or
                ' invalid entry cannot be accepted.
                If Plan Is Nothing Then Exit Sub
                Me.DialogResult = DialogResult.OK
            End Sub
        AddHandler Me.Shown,
            Sub()
                ' Selecting index 0 here fires SelectedIndexChanged, which runs the first
                ' repricing.
                If cmbInvoiceCurrency.Items.Count > 0 AndAlso cmbInvoiceCurrency.SelectedIndex < 0 Then cmbInvoiceCurrency.SelectedIndex = 0
            End Sub
    End Sub

    '==============================
    '   المنطق
    '==============================

    Private ReadOnly Property InvoiceCurrency As CurrencyHelper.CurrencyInfo
        Get
            If cmbInvoiceCurrency.SelectedIndex < 0 Then Return Nothing
            Return _currencies(cmbInvoiceCurrency.SelectedIndex)
        End Get
    End Property

    Private Sub InvoiceCurrencyChanged()
        Dim inv = InvoiceCurrency
        If inv Is Nothing Then Exit Sub
        _busy = True
        Try
            ' Repricing runs before the labels and tender boxes are filled, because both depend on
            ' the new net.
            _netEgp = _repriceFor(inv)
            lblNet.Text = _netEgp.ToString("N2") & " جنيه" &
                If(inv.MarkupPercent > 0, "   (شامل زيادة " & inv.MarkupPercent.ToString("0.##") & "%)", "") &
                "   —   1 " & inv.CurrencyCode & " = " & inv.Rate.ToString("0.####") & " جنيه"
            ' The net is converted to the foreign currency and rounded to that currency's step,
            ' and this becomes the amount due shown and prefilled.
            Dim foreignTotal = CurrencyHelper.RoundToStep(CurrencyHelper.EgpToForeign(_netEgp, inv.Rate), inv.RoundingStep)
            lblForeignTotal.Text = foreignTotal.ToString("0.##") & " " & inv.Symbol
            For Each kv In tenderBoxes
                ' The box for the invoice currency gets the amount due and all others are cleared.
                ' Invariant culture keeps the text readable by ParseAmount.
                kv.Value.Text = If(String.Equals(kv.Key, inv.CurrencyCode, StringComparison.OrdinalIgnoreCase), foreignTotal.ToString("0.##", Globalization.CultureInfo.InvariantCulture), "")
            Next
            ' The receipt language is reset from settings for this currency, and the user can
            ' still change it afterwards.
            cmbReceiptLanguage.SelectedIndex = CInt(CurrencySaleHelper.ResolveReceiptLanguage(_settings, inv))
        Finally
            _busy = False
        End Try
        ' One recalculation runs after _busy is cleared, replacing the calls suppressed during the
        ' updates above.
        Recalculate()
        Dim focusBox As TextBox = Nothing
        If tenderBoxes.TryGetValue(inv.CurrencyCode, focusBox) Then
            focusBox.Focus()
            focusBox.SelectAll()
        End If
    End Sub

    Private Shared Function ParseAmount(text As String) As Decimal
        Dim v As Decimal
        ' Arabic decimal separators become "." and commas are dropped as thousands separators, so
        ' "1,250٫5" parses as 1250.5.
        Dim t = If(text, "").Trim().Replace("٫", ".").Replace(",", "")
        If Decimal.TryParse(t, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, v) Then Return v
        ' -1 marks failure. A typed negative value also falls below zero, so the caller rejects it
        ' the same way.
        Return -1
    End Function

    Private Sub Recalculate()
        If _busy Then Exit Sub
        ' The plan is cleared and OK disabled first, so every early exit below leaves nothing to
        ' accept.
        Plan = Nothing
        btnOk.Enabled = False
        Dim inv = InvoiceCurrency
        If inv Is Nothing Then Exit Sub

        Dim tender As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        For Each kv In tenderBoxes
            ' Blank boxes are skipped and count as not tendered rather than as an error.
            If kv.Value.Text.Trim() = "" Then Continue For
            Dim amt = ParseAmount(kv.Value.Text)
            If amt < 0 Then
                ShowResult("المبلغ في خانة " & If(kv.Key = "EGP", "الجنيه", kv.Key) & " مش رقم.", False)
                Exit Sub
            End If
            tender(kv.Key) = amt
        Next
        Dim changeCode As String = If(cmbChange.SelectedIndex <= 0, "EGP", Convert.ToString(cmbChange.SelectedItem))
        Dim salePlan As CurrencySaleHelper.CurrencySalePlan = Nothing
        ' An empty string means success with salePlan filled; any other text is the reason shown
        ' in red.
        Dim why = CurrencySaleHelper.BuildCurrencySalePlan(_netEgp, inv, _currencies, tender, changeCode, salePlan)
        If why <> "" Then
            ShowResult(why, False)
            Exit Sub
        End If
        Dim changeTxt As String
        If salePlan.ChangeAmount > 0 Then
            If salePlan.ChangeCurrency = "EGP" Then
                changeTxt = "الباقي: " & salePlan.ChangeAmount.ToString("N2") & " جنيه"
            Else
                ' Foreign change uses the symbol of the currency whose code matches the plan's
                ' change currency.
                changeTxt = "الباقي: " & salePlan.ChangeAmount.ToString("0.##") & " " & _currencies.First(Function(x) x.CurrencyCode = salePlan.ChangeCurrency).Symbol
            End If
        Else
            changeTxt = "مفيش باقي."
        End If
        ' The combo index is cast straight to the enum, so the item order must match the enum's
        ' values. An index of -1 is clamped to 0.
        salePlan.ReceiptLanguage = CType(Math.Max(0, cmbReceiptLanguage.SelectedIndex), CurrencyHelper.CurrencyReceiptLanguage)
        Plan = salePlan
        ShowResult(changeTxt, True)
        btnOk.Enabled = True
    End Sub

    Private Sub ShowResult(text As String, ok As Boolean)
        lblResult.Text = text
        ' Green marks an acceptable plan and red marks an input or plan error.
        lblResult.ForeColor = If(ok, Color.DarkGreen, Color.Firebrick)
    End Sub

End Class
