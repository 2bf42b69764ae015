' Splits a fixed invoice net total across four payment methods (codes 1, 3, 6, 7). The first box,
' cash, keeps holding whatever the other boxes leave over until the user types into it. Paid,
' remaining and change are shown live. Each amount edit runs Amount_TextChanged, which may refill
' cash through FillCashWithRest and then calls UpdateTotals; the _filling flag keeps that refill
' from counting as a user edit. Ok_Click rejects invalid amounts, overpayment, underpayment when
' credit is not allowed, and received cash below the cash part. Only then does it publish the
' non-zero parts in SelectedParts and close with OK.
Imports System.Globalization

Public Class frmDirectMixedPaymentDialog
    Inherits Form

    ''' <summary>
    ''' MethodCodes and MethodNames are parallel by index, and index 0 is treated as cash everywhere
    ''' (auto-fill, change, received check), so reordering them changes behaviour.
    ''' </summary>
    Shared ReadOnly MethodCodes As Integer() = {1, 3, 6, 7}
    Shared ReadOnly MethodNames As String() = {"نقدي", "فيزا", "انستاباي", "محفظة"}

    Private ReadOnly _netTotal As Decimal
    Private ReadOnly _allowCredit As Boolean
    Private ReadOnly _amountBoxes As New List(Of TextBox)
    Private ReadOnly _txtReceived As New TextBox
    Private ReadOnly _lblPaid As New Label
    Private ReadOnly _lblRemaining As New Label
    Private ReadOnly _lblChange As New Label
    ''' <summary>
    ''' Set once the user edits the cash box itself and never reset, so from then on cash is no
    ''' longer recalculated from the other boxes.
    ''' </summary>
    Private _cashEdited As Boolean
    ''' <summary>
    ''' True only while FillCashWithRest writes the cash box, so the TextChanged raised by that
    ''' write is ignored instead of marking cash as user-edited.
    ''' </summary>
    Private _filling As Boolean

    ''' <summary>
    ''' Pairs of method code and amount, one per method whose amount is above zero, in MethodCodes
    ''' order; filled only by a successful Ok_Click.
    ''' </summary>
    Public ReadOnly Property SelectedParts As List(Of KeyValuePair(Of Integer, Decimal)) = New List(Of KeyValuePair(Of Integer, Decimal))

    Public Sub New(netTotal As Decimal, allowCredit As Boolean)
        ' Rounded to two decimals so that comparisons with the two-decimal parsed amounts are
        ' exact, e.g. 99.996 becomes 100.00.
        _netTotal = Math.Round(netTotal, 2)
        _allowCredit = allowCredit
        Me.Text = "دفع مختلط"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.KeyPreview = True
        Me.AutoScaleMode = AutoScaleMode.Dpi
        Me.Font = New Font("Tahoma", 11, FontStyle.Bold)
        Me.BackColor = Color.White

        Dim rootPanel As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(14), .AutoSize = True}

        rootPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 230))
        rootPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 190))

        AddRow(rootPanel, "صافي الفاتورة", New Label With {.Text = _netTotal.ToString("0.00"), .ForeColor = Color.DarkBlue, .AutoSize = False, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .BackColor = Color.AliceBlue})

        For i As Integer = 0 To MethodCodes.Length - 1
            Dim amountBox As New TextBox With {.Dock = DockStyle.Fill, .TextAlign = HorizontalAlignment.Center, .Text = "0"}
            AddHandler amountBox.TextChanged, AddressOf Amount_TextChanged
            ' Selecting all on entry lets a typed value replace the default "0".
            AddHandler amountBox.Enter, Sub(s, e) DirectCast(s, TextBox).SelectAll()
            _amountBoxes.Add(amountBox)
            AddRow(rootPanel, MethodNames(i), amountBox)
        Next

        For Each lbl As Label In New Label() {_lblPaid, _lblRemaining, _lblChange}
            lbl.AutoSize = False
            lbl.Dock = DockStyle.Fill
            lbl.TextAlign = ContentAlignment.MiddleCenter
        Next

        AddRow(rootPanel, "إجمالي المدفوع", _lblPaid)
        AddRow(rootPanel, If(_allowCredit, "الباقي آجل على العميل", "المتبقي"), _lblRemaining)

        _txtReceived.Dock = DockStyle.Fill
        _txtReceived.TextAlign = HorizontalAlignment.Center
        ' Received cash only feeds the change label, so it calls UpdateTotals directly and never
        ' triggers the cash auto-fill.
        AddHandler _txtReceived.TextChanged, Sub(s, e) UpdateTotals()
        AddHandler _txtReceived.Enter, Sub(s, e) _txtReceived.SelectAll()
        AddRow(rootPanel, "المستلم نقدًا من العميل", _txtReceived)
        AddRow(rootPanel, "الباقي للعميل (فكة)", _lblChange)

        Dim buttonsPanel As New FlowLayoutPanel With {
            .Dock = DockStyle.Fill,
            .AutoSize = True,
            .FlowDirection = FlowDirection.RightToLeft
        }
        Dim okButton As New Button With {.Text = "حفظ", .Width = 120, .Height = 38, .BackColor = Color.SeaGreen, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat}
        Dim cancelButton As New Button With {.Text = "إلغاء", .Width = 120, .Height = 38, .DialogResult = DialogResult.Cancel, .FlatStyle = FlatStyle.Flat}
        AddHandler okButton.Click, AddressOf Ok_Click
        buttonsPanel.Controls.Add(okButton)
        buttonsPanel.Controls.Add(cancelButton)
        ' The buttons row goes at the current RowCount and spans both columns, then RowCount is
        ' advanced the same way AddRow does it.
        rootPanel.Controls.Add(buttonsPanel, 0, rootPanel.RowCount)
        rootPanel.SetColumnSpan(buttonsPanel, 2)
        rootPanel.RowCount += 1

        Me.Controls.Add(rootPanel)
        Me.AcceptButton = okButton
        Me.CancelButton = cancelButton
        Me.ClientSize = New Size(460, 474)

        ' With every other box still "0", this fills cash with the whole net total. UpdateTotals
        ' must follow because _filling suppressed the handler that would otherwise refresh the
        ' labels.
        FillCashWithRest()
        UpdateTotals()
    End Sub

    Private Shared Sub AddRow(layout As TableLayoutPanel, caption As String, editor As Control)
        ' Each row is 34 pixels: caption in column 0, editor in column 1, both at the current
        ' RowCount, which is then incremented so the next row lands below.
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34))
        layout.Controls.Add(New Label With {.Text = caption, .AutoSize = False, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleRight, .ForeColor = Color.DarkSlateGray}, 0, layout.RowCount)
        editor.Margin = New Padding(3)
        layout.Controls.Add(editor, 1, layout.RowCount)
        layout.RowCount += 1
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Focus starts on index 1, the first non-cash method, since cash fills itself.
        _amountBoxes(1).Focus()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Enter in a text box moves to the next control instead of firing AcceptButton; in the
        ' received-cash box it submits. Returning True consumes the key.
        If keyData = Keys.Enter AndAlso TypeOf Me.ActiveControl Is TextBox Then
            If Me.ActiveControl Is _txtReceived Then
                Ok_Click(Me, EventArgs.Empty)
            Else
                Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
            End If
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Blank text counts as a valid zero. Invariant culture without thousands separators is tried
    ''' first, so "12.50" reads as 12.5 in any locale, then the current culture with separators. The
    ''' result is rounded to two decimals, and negatives return False, e.g. "-5".
    ''' </summary>
    Private Shared Function ParseAmount(text As String, ByRef value As Decimal) As Boolean
        text = If(text, "").Trim()
        If text = "" Then
            value = 0
            Return True
        End If
        If (Decimal.TryParse(text, NumberStyles.Number And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture, value) OrElse Decimal.TryParse(text, NumberStyles.Number, CultureInfo.CurrentCulture, value)) Then
            value = Math.Round(value, 2)
            Return (value >= 0)
        End If
        Return False
    End Function

    Private Function AmountOf(index As Integer) As Decimal
        Dim amount As Decimal
        ' Unparseable text counts as 0 for the live totals; Ok_Click rejects it instead.
        Return If(ParseAmount(_amountBoxes(index).Text, amount), amount, 0D)
    End Function

    Private Function OthersTotal() As Decimal
        Dim total As Decimal = 0
        ' Starts at 1 to leave out the cash box.
        For i As Integer = 1 To _amountBoxes.Count - 1
            total += AmountOf(i)
        Next
        Return total
    End Function

    Private Sub FillCashWithRest()
        _filling = True
        Try
            ' E.g. net 250 with 100 and 50 in other boxes gives cash "100". If the others exceed
            ' the net total, cash clamps to 0. "0.##" drops trailing zeros, so 12.50 shows as
            ' "12.5".
            _amountBoxes(0).Text = Math.Max(0D, _netTotal - OthersTotal()).ToString("0.##")
        Finally
            _filling = False
        End Try
    End Sub

    Private Sub Amount_TextChanged(sender As Object, e As EventArgs)
        If _filling Then Return
        ' Editing cash marks it user-owned; editing any other box refills cash only while cash is
        ' still untouched.
        If sender Is _amountBoxes(0) Then
            _cashEdited = True
        ElseIf Not _cashEdited Then
            FillCashWithRest()
        End If
        UpdateTotals()
    End Sub

    Private Sub UpdateTotals()
        Dim paid = AmountOf(0) + OthersTotal()
        Dim remaining = _netTotal - paid
        _lblPaid.Text = paid.ToString("0.00")
        _lblRemaining.Text = remaining.ToString("0.00")
        ' Green when exactly settled, orange when short and credit is allowed, maroon otherwise
        ' (short without credit, or overpaid with a negative remainder).
        _lblRemaining.ForeColor = If(remaining = 0D, Color.DarkGreen, If((remaining > 0D AndAlso _allowCredit), Color.DarkOrange, Color.Maroon))

        Dim received As Decimal
        If _txtReceived.Text.Trim() <> "" AndAlso ParseAmount(_txtReceived.Text, received) Then
            ' Change is measured against the cash part only, e.g. cash 100 and received 200 give
            ' 100.00; other methods do not affect it.
            Dim change As Decimal = received - AmountOf(0)
            _lblChange.Text = change.ToString("0.00")
            _lblChange.ForeColor = If(change >= 0D, Color.DarkGreen, Color.Maroon)
        Else
            _lblChange.Text = ""
        End If
    End Sub

    Private Sub Ok_Click(sender As Object, e As EventArgs)
        Dim parts As New List(Of KeyValuePair(Of Integer, Decimal))
        Dim sum As Decimal = 0
        Dim receivedCash As Decimal = 0

        ' Stops at the first invalid box and focuses it; zero amounts are valid but left out of
        ' parts.
        For i As Integer = 0 To _amountBoxes.Count - 1
            Dim amount As Decimal
            If Not ParseAmount(_amountBoxes(i).Text, amount) Then
                MessageBox.Show("قيمة " & MethodNames(i) & " غير صحيحة.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                _amountBoxes(i).Focus()
                Return
            End If
            If amount > 0 Then
                parts.Add(New KeyValuePair(Of Integer, Decimal)(MethodCodes(i), amount))
                sum += amount
            End If
        Next

        ' Overpayment is never accepted; without credit the sum must equal the net total exactly,
        ' while with credit it may fall short.
        If sum > _netTotal Then
            MessageBox.Show("المدفوع (" & sum.ToString("0.00") & ") أكبر من صافي الفاتورة (" & _netTotal.ToString("0.00") & ").", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If sum < _netTotal AndAlso Not _allowCredit Then
            MessageBox.Show("عميل النقدي لازم يدفع الفاتورة كلها." & vbCrLf & "مجموع الأجزاء لازم يساوي " & _netTotal.ToString("0.00") & ".", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' With credit allowed, an all-zero entry passes the checks above, so it is rejected here
        ' unless the net total itself is zero.
        If (parts.Count = 0) AndAlso _netTotal > 0D Then
            MessageBox.Show("اكتب مبلغ طريقة دفع واحدة على الأقل، أو اختار «أجل» بدل «مختلط».", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' Received cash is optional; when given, it must parse and cover the cash part, which the
        ' loop above already validated.
        If _txtReceived.Text.Trim() <> "" Then
            If Not ParseAmount(_txtReceived.Text, receivedCash) Then
                MessageBox.Show("المبلغ المستلم نقدًا غير صحيح.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                _txtReceived.Focus()
                Return
            End If
            If receivedCash < AmountOf(0) Then
                MessageBox.Show("المستلم نقدًا أقل من الجزء النقدي (" & AmountOf(0).ToString("0.00") & ").", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                _txtReceived.Focus()
                Return
            End If
        End If

        ' Cleared first so that only this submission's parts remain.
        Me.SelectedParts.Clear()
        Me.SelectedParts.AddRange(parts)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
