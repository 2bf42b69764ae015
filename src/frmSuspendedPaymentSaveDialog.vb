' Modal dialog used when saving a suspended payment: it shows the current method, paid and due
' amounts, and returns a list of payment parts, plus a delivery salesman and a print flag when the
' method code is 2. The constructor clones the incoming parts, binds the combos, fills the parts
' grid and then lays out the form. btnOk_Click picks the result. With CheckBox1 unchecked it keeps
' the original split through BuildKeepAsIsParts. With code 8 it reads the grid through
' BuildMixedParts. Any other code gives one part for the whole settlement amount. All amounts are
' rounded to 2 decimals and checked against _settlementAmount within 0.009.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms

Public Class frmSuspendedPaymentSaveDialog

    ''' <summary>
    ''' One combo row; the combos bind Code as ValueMember and Name as DisplayMember, so
    ''' SelectedValue yields the integer code.
    ''' </summary>
    Private Class PaymentOption
        Public Property Code As Integer
        Public Property Name As String = ""
    End Class

    ''' <summary>
    ''' One delivery employee row; LinkId is both the combo value and the id returned on OK, and
    ''' LegacyLinkId is filled with the same value when binding.
    ''' </summary>
    Private Class DeliverySalesmanOption
        Public Property LinkId As Integer
        Public Property EmployeeId As Integer
        Public Property LegacyLinkId As Integer
        Public Property EmployeeCode As String = ""
        Public Property FullName As String = ""

        ''' <summary>
        ''' Gives "code - name" when both are non-empty, otherwise whichever one is set; with code
        ''' "E7" and an empty name it returns "E7", and with both empty it returns an empty string.
        ''' </summary>
        Public ReadOnly Property DisplayText As String
            Get
                If EmployeeCode <> "" AndAlso FullName <> "" Then
                    Return $"{EmployeeCode} - {FullName}"
                End If

                If FullName <> "" Then Return FullName
                Return EmployeeCode
            End Get
        End Property

        ''' <summary>
        ''' Returning DisplayText keeps the item's text the same wherever the combo falls back to
        ''' ToString.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>
    ''' Holds Clone() results of the caller's parts, with null entries dropped; prefill and
    ''' keep-as-is read it, and BuildKeepAsIsParts clones it again before changing any Amount.
    ''' </summary>
    Private ReadOnly _originalParts As New List(Of InvoicePaymentPartInfo)()
    Private ReadOnly _paidAmount As Decimal
    ''' <summary>
    ''' Target total for every part list: the due amount when positive, else the paid amount,
    ''' rounded; paid 100 and due 0 gives 100, and due 250.456 gives 250.46.
    ''' </summary>
    Private ReadOnly _settlementAmount As Decimal
    Private _currentMethodCode As Integer = 1
    Private _isInitializing As Boolean = False
    ''' <summary>
    ''' True only when the normalized method is 2; this shows the delivery panel and makes OK
    ''' require a salesman.
    ''' </summary>
    Private ReadOnly _showDeliveryOptions As Boolean
    ''' <summary>
    ''' These three fields and _printReceiptAfterSave are filled only by btnOk_Click in delivery
    ''' mode; otherwise they keep these defaults.
    ''' </summary>
    Private _selectedDeliverySalesmanId As Integer = 0
    Private _selectedDeliverySalesmanCode As String = ""
    Private _selectedDeliverySalesmanName As String = ""
    Private _printReceiptAfterSave As Boolean = False

    ''' <summary>
    ''' Combos are bound before PrefillFromOriginalParts sets their values, and CheckBox1 is forced
    ''' off before UpdateChangeModeVisibility, so the dialog always opens in keep-as-is mode with
    ''' totals computed last.
    ''' </summary>
    Public Sub New(currentMethodCode As Integer, currentMethodText As String, paidAmount As Decimal, dueAmount As Decimal, originalParts As IEnumerable(Of InvoicePaymentPartInfo), Optional currentDeliverySalesmanId As Integer = 0, Optional printReceiptAfterSave As Boolean = False)
        InitializeComponent()

        _isInitializing = True
        ' An out-of-range code such as 0 or 9 becomes 1, so delivery mode turns on only for an
        ' explicit 2.
        _currentMethodCode = NormalizePaymentMethodCode(currentMethodCode)
        _showDeliveryOptions = (_currentMethodCode = 2)
        _paidAmount = Math.Round(paidAmount, 2)
        _settlementAmount = Math.Round(If(dueAmount > 0D, dueAmount, paidAmount), 2)

        txtCurrentMethod.Text = If(currentMethodText, "").Trim()
        txtCurrentPaid.Text = _paidAmount.ToString("0.##")
        ' The due box shows the rounded due amount as given, even when zero, while the settlement
        ' falls back to the paid amount.
        txtCurrentDue.Text = Math.Round(dueAmount, 2).ToString("0.##")

        If originalParts IsNot Nothing Then
            For Each part As InvoicePaymentPartInfo In originalParts
                If part Is Nothing Then Continue For
                _originalParts.Add(part.Clone())
            Next
        End If

        BindPaymentMethodCombos()
        BindDeliverySalesmanOptions(currentDeliverySalesmanId)
        chkPrintReceipt.Checked = printReceiptAfterSave
        PrefillFromOriginalParts()
        CheckBox1.Checked = False
        UpdateChangeModeVisibility()
        UpdateMixedTotals()
        _isInitializing = False
    End Sub

    ''' <summary>
    ''' Set only just before the dialog closes with OK; after a cancel it keeps whatever it held
    ''' before, null for a new dialog.
    ''' </summary>
    Public Property SelectedPaymentParts As List(Of InvoicePaymentPartInfo)
    Public ReadOnly Property PaymentChanged As Boolean
        Get
            ' CheckBox1 mirrors chkChangePayment and is the flag the rest of the class reads.
            Return CheckBox1.Checked
        End Get
    End Property
    Public ReadOnly Property SelectedDeliverySalesmanId As Integer
        Get
            Return _selectedDeliverySalesmanId
        End Get
    End Property

    Public ReadOnly Property SelectedDeliverySalesmanCode As String
        Get
            Return _selectedDeliverySalesmanCode
        End Get
    End Property

    Public ReadOnly Property SelectedDeliverySalesmanName As String
        Get
            Return _selectedDeliverySalesmanName
        End Get
    End Property
    Public ReadOnly Property PrintReceiptAfterSave As Boolean
        Get
            Return _printReceiptAfterSave
        End Get
    End Property

    ''' <summary>
    ''' Does nothing unless delivery mode is on. It loads employee rows into options, skipping rows
    ''' whose ids are not positive. Any exception stops loading, and the combo gets the rows
    ''' gathered so far.
    ''' </summary>
    Private Sub BindDeliverySalesmanOptions(currentDeliverySalesmanId As Integer)
        If Not _showDeliveryOptions OrElse cmbDeliverySalesman Is Nothing Then
            Return
        End If

        Dim options As New List(Of DeliverySalesmanOption)()

        Try
            EmployeeHelper.EnsureEmployeeSchema(ModCS.cs)
            Dim dt As DataTable = EmployeeHelper.GetDeliveryEmployeeSalesmanSelectionTable(ModCS.cs, False)
            For Each row As DataRow In dt.Rows
                ' Val turns non-numeric text into 0, so such rows fail the next check and are
                ' skipped.
                Dim employeeId As Integer = CInt(Val(row("EmployeeID")))
                Dim linkId As Integer = CInt(Val(row("SalesmanLinkID")))
                If employeeId <= 0 OrElse linkId <= 0 Then Continue For

                options.Add(New DeliverySalesmanOption() With {
                            .LinkId = linkId,
                            .EmployeeId = employeeId,
                            .LegacyLinkId = linkId,
                            .EmployeeCode = Convert.ToString(row("EmployeeCode")).Trim(),
                            .FullName = Convert.ToString(row("FullName")).Trim()
                        })
            Next
        Catch
        End Try

        cmbDeliverySalesman.DisplayMember = "DisplayText"
        cmbDeliverySalesman.ValueMember = "LinkId"
        ' Clearing DataSource first makes the combo rebind to the new list.
        cmbDeliverySalesman.DataSource = Nothing
        cmbDeliverySalesman.DataSource = options

        ' A positive id matches LinkId; a negative id matches EmployeeId by absolute value, so -15
        ' selects employee 15; 0 skips matching.
        If currentDeliverySalesmanId <> 0 Then
            For Each [option] As DeliverySalesmanOption In options
                If [option].LinkId = currentDeliverySalesmanId OrElse
                   (currentDeliverySalesmanId < 0 AndAlso [option].EmployeeId = Math.Abs(currentDeliverySalesmanId)) OrElse
                   (currentDeliverySalesmanId > 0 AndAlso [option].LegacyLinkId = currentDeliverySalesmanId) Then
                    cmbDeliverySalesman.SelectedItem = [option]
                    Exit For
                End If
            Next
        End If

        ' When nothing matched, the first salesman is preselected, so OK can pass without an
        ' explicit choice.
        If cmbDeliverySalesman.SelectedIndex < 0 AndAlso cmbDeliverySalesman.Items.Count > 0 Then
            cmbDeliverySalesman.SelectedIndex = 0
        End If
    End Sub

    Private Sub BindPaymentMethodCombos()
        ' Code 0 is a placeholder, so "no new method chosen" can be detected; neither list offers
        ' code 2.
        Dim changeOptions As New List(Of PaymentOption) From {
            New PaymentOption() With {.Code = 0, .Name = "اختر طريقة السداد الجديدة"},
            New PaymentOption() With {.Code = 1, .Name = "نقدي"},
            New PaymentOption() With {.Code = 3, .Name = "فيزا"},
            New PaymentOption() With {.Code = 4, .Name = "أجل"},
            New PaymentOption() With {.Code = 5, .Name = "تعاقد"},
            New PaymentOption() With {.Code = 6, .Name = "انستاباي"},
            New PaymentOption() With {.Code = 7, .Name = "محفظة"},
            New PaymentOption() With {.Code = 8, .Name = "مختلط"}
        }

        ' The part list leaves out 0 and 8, so a part can't itself be mixed.
        Dim partOptions As New List(Of PaymentOption) From {
            New PaymentOption() With {.Code = 1, .Name = "نقدي"},
            New PaymentOption() With {.Code = 3, .Name = "فيزا"},
            New PaymentOption() With {.Code = 4, .Name = "أجل"},
            New PaymentOption() With {.Code = 5, .Name = "تعاقد"},
            New PaymentOption() With {.Code = 6, .Name = "انستاباي"},
            New PaymentOption() With {.Code = 7, .Name = "محفظة"}
        }

        cmbPaymentMethod.DisplayMember = "Name"
        cmbPaymentMethod.ValueMember = "Code"
        cmbPaymentMethod.DataSource = changeOptions

        cmbPartMethod.DisplayMember = "Name"
        cmbPartMethod.ValueMember = "Code"
        cmbPartMethod.DataSource = partOptions
    End Sub

    ''' <summary>
    ''' Resets the new-method combo to the placeholder. With no parts, the part combo defaults to 1.
    ''' With several distinct codes, the grid is loaded and the part combo takes the first row's
    ''' code. With a single code, the combo takes that code and the grid is loaded. Every non-empty
    ''' case fills the grid.
    ''' </summary>
    Private Sub PrefillFromOriginalParts()
        SetComboValue(cmbPaymentMethod, 0)

        If _originalParts.Count = 0 Then
            SetComboValue(cmbPartMethod, 1)
            Return
        End If

        Dim distinctCodes As List(Of Integer) = _originalParts _
            .Select(Function(item) NormalizePaymentMethodCode(item.PaymentMethodCode)) _
            .Distinct() _
            .ToList()

        If distinctCodes.Count > 1 Then
            LoadPartsIntoGrid(_originalParts)
            If dgvParts.Rows.Count > 0 Then
                SetComboValue(cmbPartMethod, CInt(Val(dgvParts.Rows(0).Cells("colPartMethodCode").Value)))
            End If
            Return
        End If

        Dim firstMethod As Integer = NormalizePaymentMethodCode(distinctCodes(0))
        SetComboValue(cmbPartMethod, firstMethod)
        LoadPartsIntoGrid(_originalParts)
    End Sub

    Private Sub chkChangePayment_CheckedChanged(sender As Object, e As EventArgs)
        CheckBox1.Checked = chkChangePayment.Checked
        UpdateChangeModeVisibility()
    End Sub

    ''' <summary>
    ''' Re-laying out here shows the parts group only while code 8 is selected and change mode is
    ''' on.
    ''' </summary>
    Private Sub cmbPaymentMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPaymentMethod.SelectedIndexChanged
        CheckBox1.Checked = chkChangePayment.Checked
        UpdateChangeModeVisibility()
    End Sub

    ''' <summary>
    ''' Panel visibility follows CheckBox1; the layout uses the selected code even when change mode
    ''' is off, though the height only matters when it is on.
    ''' </summary>
    Private Sub UpdateChangeModeVisibility()
        pnlChange.Enabled = CheckBox1.Checked
        pnlChange.Visible = CheckBox1.Checked

        Dim selectedMethodCode As Integer = GetSelectedComboCode(cmbPaymentMethod)
        grpMixed.Visible = CheckBox1.Checked AndAlso (selectedMethodCode = 8)
        UpdateLayoutForMode(selectedMethodCode = 8)
    End Sub

    ''' <summary>
    ''' Stacks the panels from pnlCurrent downward with an 8-pixel gap and sizes the client area to
    ''' end 12 pixels under pnlButtons. The change panel is 284 tall for mixed mode and 56
    ''' otherwise.
    ''' </summary>
    Private Sub UpdateLayoutForMode(showMixed As Boolean)
        Const margin As Integer = 8

        Dim nextTop As Integer = pnlCurrent.Bottom + margin

        If pnlDeliveryOptions IsNot Nothing Then
            pnlDeliveryOptions.Location = New Point(12, nextTop)
            pnlDeliveryOptions.Visible = _showDeliveryOptions
            If _showDeliveryOptions Then
                nextTop = pnlDeliveryOptions.Bottom + margin
            End If
        End If

        CheckBox1.Top = nextTop

        Dim changePanelTop As Integer = nextTop
        If CheckBox1.Visible Then
            changePanelTop = CheckBox1.Bottom + margin
        End If
        pnlChange.Top = changePanelTop

        ' With change mode off, the buttons sit 10 pixels below where the change panel would
        ' start, and the hidden panel takes no space.
        If Not CheckBox1.Checked Then
            pnlButtons.Top = changePanelTop + 10
            ClientSize = New Size(ClientSize.Width, pnlButtons.Bottom + 12)
            Return
        End If

        If showMixed Then
            pnlChange.Height = 284
        Else
            pnlChange.Height = 56
        End If

        pnlButtons.Top = pnlChange.Bottom + margin
        ClientSize = New Size(ClientSize.Width, pnlButtons.Bottom + 12)
    End Sub

    ''' <summary>
    ''' Validates the part method and amount, then adds the amount to an existing row with the same
    ''' method instead of adding a row. A cash row of 50 plus a new cash part of 25.5 becomes 75.5.
    ''' </summary>
    Private Sub btnAddPart_Click(sender As Object, e As EventArgs) Handles btnAddPart.Click
        Dim methodCode As Integer = GetSelectedComboCode(cmbPartMethod)
        If methodCode <= 0 OrElse methodCode = 8 Then
            MessageBox.Show("الرجاء اختيار طريقة الجزء أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbPartMethod.Focus()
            Return
        End If

        Dim amount As Decimal
        ' Decimal.TryParse uses the current culture, so the decimal separator follows the machine
        ' settings.
        If Not Decimal.TryParse(txtPartAmount.Text.Trim(), amount) OrElse amount <= 0D Then
            MessageBox.Show("الرجاء إدخال قيمة صحيحة للجزء.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtPartAmount.Focus()
            txtPartAmount.SelectAll()
            Return
        End If

        amount = Math.Round(amount, 2)

        Dim merged As Boolean = False
        For Each row As DataGridViewRow In dgvParts.Rows
            If row.IsNewRow Then Continue For

            Dim rowMethodCode As Integer = NormalizePaymentMethodCode(CInt(Val(row.Cells("colPartMethodCode").Value)))
            If rowMethodCode <> methodCode Then Continue For

            Dim currentValue As Decimal = Math.Round(CDec(Val(row.Cells("colPartAmount").Value)), 2)
            row.Cells("colPartAmount").Value = Math.Round(currentValue + amount, 2).ToString("0.##")
            merged = True
            Exit For
        Next

        If Not merged Then
            dgvParts.Rows.Add(methodCode, GetPaymentMethodName(methodCode), amount.ToString("0.##"))
        End If

        txtPartAmount.Clear()
        UpdateMixedTotals()
    End Sub

    ''' <summary>
    ''' Removes only the first selected row, then recomputes the totals.
    ''' </summary>
    Private Sub btnRemovePart_Click(sender As Object, e As EventArgs) Handles btnRemovePart.Click
        If dgvParts.SelectedRows.Count = 0 Then Return
        dgvParts.Rows.Remove(dgvParts.SelectedRows(0))
        UpdateMixedTotals()
    End Sub

    ''' <summary>
    ''' Delivery validation runs first, so a missing salesman blocks every save path; the three
    ''' branches below then build SelectedPaymentParts.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        If _showDeliveryOptions Then
            Dim deliveryOption As DeliverySalesmanOption = TryCast(cmbDeliverySalesman.SelectedItem, DeliverySalesmanOption)
            If deliveryOption Is Nothing OrElse deliveryOption.LinkId = 0 Then
                MessageBox.Show("الرجاء اختيار مندوب التوصيل.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cmbDeliverySalesman.Focus()
                Return
            End If

            _selectedDeliverySalesmanId = deliveryOption.LinkId
            _selectedDeliverySalesmanCode = deliveryOption.EmployeeCode
            _selectedDeliverySalesmanName = deliveryOption.FullName
            _printReceiptAfterSave = chkPrintReceipt.Checked
        End If
        If Not CheckBox1.Checked Then
            Dim keepAsIsParts As List(Of InvoicePaymentPartInfo) = BuildKeepAsIsParts()
            ' Nothing means a validation message was shown, so the dialog stays open.
            If keepAsIsParts Is Nothing Then Return

            SelectedPaymentParts = keepAsIsParts
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        Dim selectedMethodCode As Integer = GetSelectedComboCode(cmbPaymentMethod)
        If selectedMethodCode <= 0 Then
            MessageBox.Show("الرجاء اختيار طريقة السداد الجديدة أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbPaymentMethod.Focus()
            Return
        End If

        If selectedMethodCode = 8 Then
            Dim mixedParts As List(Of InvoicePaymentPartInfo) = BuildMixedParts()
            If mixedParts Is Nothing Then Return

            SelectedPaymentParts = mixedParts
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        ' A single method takes the whole settlement amount, whatever the old split was.
        SelectedPaymentParts = New List(Of InvoicePaymentPartInfo) From {
            New InvoicePaymentPartInfo() With {
                .PaymentMethodCode = NormalizePaymentMethodCode(selectedMethodCode),
                .Amount = _settlementAmount
            }
        }

        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' With no parts, it returns one part with the current method for the full settlement. With one
    ''' part, a clone gets its amount overwritten with the settlement. With several, their sum must
    ''' match: 60+40 against 100 passes, while 60+30 fails and switches the dialog to mixed change
    ''' mode.
    ''' </summary>
    Private Function BuildKeepAsIsParts() As List(Of InvoicePaymentPartInfo)
        If _originalParts.Count = 0 Then
            Return New List(Of InvoicePaymentPartInfo) From {
                New InvoicePaymentPartInfo() With {
                    .PaymentMethodCode = _currentMethodCode,
                    .Amount = _settlementAmount
                }
            }
        End If

        Dim cloned As List(Of InvoicePaymentPartInfo) = CloneParts(_originalParts)
        If cloned.Count = 1 Then
            cloned(0).Amount = _settlementAmount
            Return cloned
        End If

        Dim totalPartsAmount As Decimal = Math.Round(cloned.Sum(Function(item) item.Amount), 2)
        If Math.Abs(totalPartsAmount - _settlementAmount) > 0.009D Then
            MessageBox.Show("قيمة المدفوع الحالية لا تطابق التوزيع القديم." & vbCrLf & "الرجاء تفعيل تغيير طريقة السداد ثم إعادة توزيع الأجزاء.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Checking chkChangePayment raises its handler, which syncs CheckBox1 and re-lays out;
            ' CheckBox1 is then also set directly.
            chkChangePayment.Checked = True
            CheckBox1.Checked = True
            SetComboValue(cmbPaymentMethod, 8)
            Return Nothing
        End If

        Return cloned
    End Function

    ''' <summary>
    ''' Builds parts from the grid. It rejects a zero settlement and skips rows with an invalid code
    ''' or a non-positive amount. At least one part must remain, and the sum must equal the
    ''' settlement within 0.009.
    ''' </summary>
    Private Function BuildMixedParts() As List(Of InvoicePaymentPartInfo)
        If _settlementAmount <= 0D Then
            MessageBox.Show("لا يمكن استخدام السداد المختلط والمدفوع الحالي يساوي صفر.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If

        Dim finalParts As New List(Of InvoicePaymentPartInfo)()
        Dim totalParts As Decimal = 0D

        For Each row As DataGridViewRow In dgvParts.Rows
            If row.IsNewRow Then Continue For

            Dim methodCode As Integer = NormalizePaymentMethodCode(CInt(Val(row.Cells("colPartMethodCode").Value)))
            Dim amount As Decimal = Math.Round(CDec(Val(row.Cells("colPartAmount").Value)), 2)

            If methodCode <= 0 OrElse methodCode = 8 OrElse amount <= 0D Then Continue For

            finalParts.Add(New InvoicePaymentPartInfo() With {
                .PaymentMethodCode = methodCode,
                .Amount = amount
            })
            totalParts += amount
        Next

        totalParts = Math.Round(totalParts, 2)
        If finalParts.Count = 0 Then
            MessageBox.Show("الرجاء إضافة جزء واحد على الأقل.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If

        If Math.Abs(totalParts - _settlementAmount) > 0.009D Then
            MessageBox.Show("إجمالي الأجزاء يجب أن يساوي المدفوع الحالي بالكامل.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If

        Return finalParts
    End Function

    ''' <summary>
    ''' Rows are added in column order code, name, amount; the amount is stored as formatted text,
    ''' which later readers parse back with Val.
    ''' </summary>
    Private Sub LoadPartsIntoGrid(parts As IEnumerable(Of InvoicePaymentPartInfo))
        dgvParts.Rows.Clear()
        If parts Is Nothing Then
            UpdateMixedTotals()
            Return
        End If

        For Each part As InvoicePaymentPartInfo In parts
            If part Is Nothing Then Continue For
            dgvParts.Rows.Add(
                NormalizePaymentMethodCode(part.PaymentMethodCode),
                GetPaymentMethodName(part.PaymentMethodCode),
                Math.Round(part.Amount, 2).ToString("0.##")
            )
        Next

        UpdateMixedTotals()
    End Sub

    ''' <summary>
    ''' Sums the grid amounts and shows remaining = settlement - total. With a settlement of 100 and
    ''' parts of 60 and 30, remaining is 10 and shown maroon; it turns green only within 0.009 of
    ''' zero.
    ''' </summary>
    Private Sub UpdateMixedTotals()
        Dim total As Decimal = 0D
        For Each row As DataGridViewRow In dgvParts.Rows
            If row.IsNewRow Then Continue For
            total += Math.Round(CDec(Val(row.Cells("colPartAmount").Value)), 2)
        Next

        total = Math.Round(total, 2)
        Dim remaining As Decimal = Math.Round(_settlementAmount - total, 2)

        lblMixedTotal.Text = "إجمالي الأجزاء: " & total.ToString("0.##")
        lblMixedRemaining.Text = "المتبقي: " & remaining.ToString("0.##")
        lblMixedRemaining.ForeColor = If(Math.Abs(remaining) <= 0.009D, Color.DarkGreen, Color.Maroon)
    End Sub

    ''' <summary>
    ''' Returns 0 for no selection or the placeholder before normalizing, so the placeholder isn't
    ''' turned into 1.
    ''' </summary>
    Private Function GetSelectedComboCode(combo As ComboBox) As Integer
        If combo Is Nothing OrElse combo.SelectedValue Is Nothing Then Return 0
        Dim code As Integer = CInt(Val(combo.SelectedValue))
        If code = 0 Then Return 0
        Return NormalizePaymentMethodCode(code)
    End Function

    Private Sub SetComboValue(combo As ComboBox, value As Integer)
        If combo Is Nothing Then Return
        ' Zero is passed through so the placeholder can be selected; any other value is normalized
        ' first.
        If value = 0 Then
            combo.SelectedValue = 0
        Else
            combo.SelectedValue = NormalizePaymentMethodCode(value)
        End If
    End Sub

    ''' <summary>
    ''' Values outside 1 to 8 become 1, so 0 and 9 give 1 while 2 stays 2.
    ''' </summary>
    Private Function NormalizePaymentMethodCode(value As Integer) As Integer
        If value < 1 OrElse value > 8 Then Return 1
        Return value
    End Function

    ''' <summary>
    ''' Code 2 and any out-of-range code fall to Case Else and get the same name as code 1.
    ''' </summary>
    Private Function GetPaymentMethodName(paymentMethodCode As Integer) As String
        Select Case NormalizePaymentMethodCode(paymentMethodCode)
            Case 1 : Return "نقدي"
            Case 3 : Return "فيزا"
            Case 4 : Return "أجل"
            Case 5 : Return "تعاقد"
            Case 6 : Return "انستاباي"
            Case 7 : Return "محفظة"
            Case 8 : Return "مختلط"
            Case Else : Return "نقدي"
        End Select
    End Function

    ''' <summary>
    ''' Returns an empty list for a null source and skips null items, so callers can index and sum
    ''' it directly.
    ''' </summary>
    Private Function CloneParts(source As IEnumerable(Of InvoicePaymentPartInfo)) As List(Of InvoicePaymentPartInfo)
        Dim result As New List(Of InvoicePaymentPartInfo)()
        If source Is Nothing Then Return result

        For Each item As InvoicePaymentPartInfo In source
            If item Is Nothing Then Continue For
            result.Add(item.Clone())
        Next

        Return result
    End Function

    ''' <summary>
    ''' This handler is attached to chkChangePayment; it copies its state into CheckBox1 and re-lays
    ''' out the form.
    ''' </summary>
    Private Sub chkChangePayment_CheckedChanged_1(sender As Object, e As EventArgs) Handles chkChangePayment.CheckedChanged
        CheckBox1.Checked = chkChangePayment.Checked
        UpdateChangeModeVisibility()
    End Sub
End Class
