' Collects the settings for a bulk stock edit: whether to change the expiry month, whether to
' change the quantity, and the new values for each. The checkboxes enable their inputs. The expiry
' box is normalized when focus leaves it, and the quantity box filters keystrokes. OK validates
' only the checked parts, then copies the results into the public properties and closes with
' DialogResult.OK.
Option Strict On
Option Explicit On

Public Class frmStockBulkUpdateDialog

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' These are written only by the OK handler just before the dialog closes, so callers should
    ''' read them only after an OK result.
    ''' </summary>
    Public Property UpdateExpiry As Boolean
    Public Property ToExpiryText As String = ""
    Public Property UpdateQty As Boolean
    Public Property QtyTo As Decimal?

    ''' <summary>
    ''' Turns loose month input into MM/yyyy. For example, "3-2025" becomes "3/2025", which matches
    ''' M/yyyy and gives "03/2025".
    ''' </summary>
    Private Function NormalizeExpiryMonthInput(value As String) As String
        Dim text = If(value, "").Trim()
        If text = "" Then Return ""

        ' Dashes and dots become slashes so that a single set of formats covers all three
        ' separators.
        text = text.Replace("-", "/").Replace(".", "/")

        Dim dt As DateTime
        ' A full date keeps only its month and year, so "12.1.2026" matches d/M/yyyy and gives
        ' "01/2026".
        If DateTime.TryParseExact(text, {"M/yyyy", "MM/yyyy", "M/yy", "MM/yy", "dd/MM/yyyy", "d/M/yyyy"},
                                  System.Globalization.CultureInfo.InvariantCulture,
                                  System.Globalization.DateTimeStyles.None,
                                  dt) Then
            Return dt.ToString("MM/yyyy")
        End If

        ' Input with no separator falls through to here: "0325" yields month 3 and year 25, so it
        ' becomes "03/2025".
        Dim digits = New String(text.Where(Function(ch) Char.IsDigit(ch)).ToArray())
        If digits.Length = 4 Then
            Dim mm As Integer
            Dim yy As Integer
            If Integer.TryParse(digits.Substring(0, 2), mm) AndAlso Integer.TryParse(digits.Substring(2, 2), yy) Then
                If mm >= 1 AndAlso mm <= 12 Then
                    Return mm.ToString("00") & "/20" & yy.ToString("00")
                End If
            End If
        End If

        ' Unparseable text is returned trimmed but otherwise unchanged, so IsValidExpiryOrBlank
        ' rejects it later.
        Return text
    End Function

    ''' <summary>
    ''' Returns True with value Nothing for blank text, which lets the caller tell "empty" apart
    ''' from "invalid".
    ''' </summary>
    Private Function TryParseOptionalDecimal(text As String, ByRef value As Decimal?) As Boolean
        Dim normalized = If(text, "").Trim()
        value = Nothing

        If normalized = "" Then
            Return True
        End If

        normalized = normalized.Replace("٫", ".").Replace(",", ".")
        ' GetNumericValue maps any Unicode decimal digit to ASCII, so "١٢٫٥" becomes "12.5".
        normalized = New String(normalized.Select(Function(ch) If(Char.IsDigit(ch), ChrW(AscW("0"c) + CInt(Char.GetNumericValue(ch))), ch)).ToArray())

        Dim decimalValue As Decimal
        If Decimal.TryParse(normalized, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, decimalValue) Then
            value = decimalValue
            Return True
        End If

        ' This fallback runs only if the invariant parse fails.
        If Decimal.TryParse(normalized, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, decimalValue) Then
            value = decimalValue
            Return True
        End If

        Return False
    End Function

    Private Function IsValidExpiryOrBlank(text As String) As Boolean
        If text = "" Then Return True
        Dim parsed As DateTime
        Return DateTime.TryParseExact(text, {"MM/yyyy", "M/yyyy"}, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, parsed)
    End Function

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        If chkUpdateExpiry.Checked = False AndAlso chkUpdateQty.Checked = False Then
            MessageBox.Show("اختر تعديل الصلاحية أو الرصيد أو الاثنين معًا.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkUpdateExpiry.Focus()
            Return
        End If

        ' The normalized text is written back even when expiry is unchecked, and it is later
        ' stored in ToExpiryText either way.
        Dim expiryText = NormalizeExpiryMonthInput(txtToExpiry.Text)
        txtToExpiry.Text = expiryText

        If chkUpdateExpiry.Checked Then
            If expiryText = "" Then
                MessageBox.Show("الرجاء إدخال الصلاحية الجديدة", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtToExpiry.Focus()
                Return
            End If

            If Not IsValidExpiryOrBlank(expiryText) Then
                MessageBox.Show("الرجاء إدخال الصلاحية بالشكل MM/yyyy", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtToExpiry.Focus()
                txtToExpiry.SelectAll()
                Return
            End If
        End If

        Dim qtyToValue As Decimal? = Nothing
        If chkUpdateQty.Checked Then
            If Not TryParseOptionalDecimal(txtQtyTo.Text, qtyToValue) Then
                MessageBox.Show("الرجاء إدخال قيمة صحيحة في الرصيد", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtQtyTo.Focus()
                txtQtyTo.SelectAll()
                Return
            End If

            ' A blank quantity passes parsing as Nothing, so it must be rejected separately here.
            If Not qtyToValue.HasValue Then
                MessageBox.Show("الرجاء إدخال الرصيد الجديد", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtQtyTo.Focus()
                Return
            End If
        End If

        UpdateExpiry = chkUpdateExpiry.Checked
        ToExpiryText = expiryText
        UpdateQty = chkUpdateQty.Checked
        ' QtyTo stays Nothing when quantity is unchecked.
        QtyTo = qtyToValue

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ExpiryTextBox_Leave(sender As Object, e As EventArgs) Handles txtToExpiry.Leave
        Dim box = CType(sender, TextBox)
        Dim normalized = NormalizeExpiryMonthInput(box.Text)
        ' The comparison is against the trimmed text, so input that differs only by surrounding
        ' spaces is left as typed.
        If normalized <> box.Text.Trim() Then
            box.Text = normalized
        End If
    End Sub

    Private Sub QtyTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtQtyTo.KeyPress
        ' Char.IsDigit also admits non-ASCII digits, which TryParseOptionalDecimal converts later.
        If Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Return

        If e.KeyChar = "."c OrElse e.KeyChar = ","c Then
            Dim box = CType(sender, TextBox)
            ' Only one separator is allowed in total, and a dot and a comma count as the same
            ' separator.
            If box.Text.Contains(".") OrElse box.Text.Contains(",") Then
                e.Handled = True
            End If
            Return
        End If

        e.Handled = True
    End Sub

    Private Sub chkUpdateExpiry_CheckedChanged(sender As Object, e As EventArgs) Handles chkUpdateExpiry.CheckedChanged
        lblToExpiry.Enabled = chkUpdateExpiry.Checked
        txtToExpiry.Enabled = chkUpdateExpiry.Checked
    End Sub

    Private Sub chkUpdateQty_CheckedChanged(sender As Object, e As EventArgs) Handles chkUpdateQty.CheckedChanged
        lblQtyTo.Enabled = chkUpdateQty.Checked
        txtQtyTo.Enabled = chkUpdateQty.Checked
    End Sub

End Class
