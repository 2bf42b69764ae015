''' <summary>
''' Defines one part of an invoice payment (method, amount, finance account, reference, notes and
''' foreign-currency figures) and a fixed-size, right-to-left modal dialog for entering the account,
''' reference and notes of such a part. The caller builds the dialog with its captions and an
''' accounts DataTable, fills it through AmountText, SelectedAccountId, PaymentReference and
''' PaymentNotes, and shows it. After DialogResult.OK the caller reads the same properties back,
''' plus SelectedAccountName and SelectedAccountType taken from the chosen row. OK is only accepted
''' once an account with a positive ID is selected.
''' </summary>
Public Class InvoicePaymentPartInfo
    Public Property PaymentMethodCode As Integer
    Public Property Amount As Decimal
    Public Property FinanceAccountID As Integer
    Public Property FinanceAccountType As Integer
    Public Property FinanceAccountName As String = ""
    Public Property PaymentReference As String = ""
    Public Property PaymentNotes As String = ""
    Public Property CurrencyCode As String = ""
    Public Property ForeignAmount As Decimal
    Public Property ExchangeRate As Decimal

    ''' <summary>
    ''' Copies all ten properties into a new instance. Every field is a value type or an immutable
    ''' String, so later edits to the copy leave the original unchanged.
    ''' </summary>
    Public Function Clone() As InvoicePaymentPartInfo
        Return New InvoicePaymentPartInfo() With {
            .PaymentMethodCode = Me.PaymentMethodCode,
            .Amount = Me.Amount,
            .FinanceAccountID = Me.FinanceAccountID,
            .FinanceAccountType = Me.FinanceAccountType,
            .FinanceAccountName = Me.FinanceAccountName,
            .PaymentReference = Me.PaymentReference,
            .PaymentNotes = Me.PaymentNotes,
            .CurrencyCode = Me.CurrencyCode,
            .ForeignAmount = Me.ForeignAmount,
            .ExchangeRate = Me.ExchangeRate
        }
    End Function
End Class

Public Class frmInvoicePaymentDetails
    Inherits Form

    Private ReadOnly lblTitle As New Label()
    Private ReadOnly lblAmount As New Label()
    Private ReadOnly txtAmount As New TextBox()
    Private ReadOnly lblAccount As New Label()
    Private ReadOnly cmbAccounts As New ComboBox()
    Private ReadOnly lblReference As New Label()
    Private ReadOnly txtReference As New TextBox()
    Private ReadOnly lblNotes As New Label()
    Private ReadOnly txtNotes As New TextBox()
    Private ReadOnly btnOk As New Button()
    Private ReadOnly btnCancel As New Button()

    Public Sub New(dialogTitle As String, headerText As String, accountLabelText As String, referenceLabelText As String, accounts As DataTable)
        ' InitializeDialog must run first because ConfigureLabel writes default captions. Setting
        ' lblAccount and lblReference afterwards lets the caller's text replace those defaults
        ' instead of being overwritten by them.
        InitializeDialog()
        Me.Text = dialogTitle
        lblTitle.Text = headerText
        lblAccount.Text = accountLabelText
        lblReference.Text = referenceLabelText
        BindAccounts(accounts)
    End Sub

    ''' <summary>
    ''' The amount box is read-only, so this setter is the only way an amount gets in. Nothing is
    ''' returned as an empty string, and surrounding spaces are dropped both ways.
    ''' </summary>
    Public Property AmountText As String
        Get
            Return txtAmount.Text.Trim()
        End Get
        Set(value As String)
            txtAmount.Text = If(value, "").Trim()
        End Set
    End Property

    Public Property PaymentReference As String
        Get
            Return txtReference.Text.Trim()
        End Get
        Set(value As String)
            txtReference.Text = If(value, "").Trim()
        End Set
    End Property

    Public Property PaymentNotes As String
        Get
            Return txtNotes.Text.Trim()
        End Get
        Set(value As String)
            txtNotes.Text = If(value, "").Trim()
        End Set
    End Property

    Public Property SelectedAccountId As Integer
        Get
            ' Returns 0 when nothing is selected, the bound value is DBNull, or the value does not
            ' parse. For example, "12" gives 12 and "abc" gives 0, which btnOk_Click then rejects.
            If cmbAccounts.SelectedValue Is Nothing OrElse cmbAccounts.SelectedValue Is DBNull.Value Then Return 0
            Dim accountId As Integer = 0
            Integer.TryParse(cmbAccounts.SelectedValue.ToString(), accountId)
            Return accountId
        End Get
        Set(value As Integer)
            ' With no bound table or a non-positive ID, the first row is selected, if there is
            ' one, instead of clearing the selection.
            If cmbAccounts.DataSource Is Nothing OrElse value <= 0 Then
                If cmbAccounts.Items.Count > 0 Then
                    cmbAccounts.SelectedIndex = 0
                End If
                Return
            End If

            cmbAccounts.SelectedValue = value
            ' A value that matches no row leaves SelectedValue unchanged or Nothing (the & ""
            ' turns Nothing into ""). So asking for 7 when only 3 and 5 exist fails the comparison
            ' and falls back to the first row.
            If (cmbAccounts.SelectedValue?.ToString() & "") <> value.ToString() AndAlso cmbAccounts.Items.Count > 0 Then
                cmbAccounts.SelectedIndex = 0
            End If
        End Set
    End Property

    Public ReadOnly Property SelectedAccountName As String
        Get
            Dim drv As DataRowView = TryCast(cmbAccounts.SelectedItem, DataRowView)
            ' When the selected item is not a data row, the visible combo text is used. Otherwise
            ' the row must have an AccountName column.
            If drv Is Nothing Then Return cmbAccounts.Text.Trim()
            Return drv("AccountName").ToString().Trim()
        End Get
    End Property

    Public ReadOnly Property SelectedAccountType As Integer
        Get
            Dim drv As DataRowView = TryCast(cmbAccounts.SelectedItem, DataRowView)
            If drv Is Nothing Then Return 0
            ' Val reads the leading number in the AccountType text, and CInt rounds it. For
            ' example, "4" gives 4 and an empty or non-numeric value gives 0.
            Return CInt(Val(drv("AccountType").ToString()))
        End Get
    End Property

    Private Sub InitializeDialog()
        Font = New Font("Tahoma", 10, FontStyle.Regular, GraphicsUnit.Point)
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        BackColor = Color.White
        ClientSize = New Size(620, 360)

        lblTitle.AutoSize = False
        lblTitle.Dock = DockStyle.Top
        lblTitle.Height = 56
        lblTitle.TextAlign = ContentAlignment.MiddleCenter
        lblTitle.Font = New Font("Tahoma", 12, FontStyle.Bold, GraphicsUnit.Point)
        lblTitle.ForeColor = Color.FromArgb(38, 70, 83)
        Controls.Add(lblTitle)

        Dim tbl As New TableLayoutPanel()
        tbl.Dock = DockStyle.Fill
        tbl.Padding = New Padding(18, 12, 18, 12)
        tbl.ColumnCount = 2
        ' Rows 0–2 are fixed 44-pixel rows for amount, account and reference. Row 3 (notes) takes
        ' all leftover height, and row 4 holds the 56-pixel button strip.
        tbl.RowCount = 5
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 160))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))
        tbl.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 56))
        Controls.Add(tbl)
        ' Docking is laid out from the back of the z-order forward. Bringing the fill table to the
        ' front makes the top-docked title claim its 56 pixels first. The table then fills only
        ' the space below instead of sitting under the title.
        tbl.BringToFront()

        ConfigureLabel(lblAmount, "المبلغ:")
        ConfigureLabel(lblAccount, "الحساب:")
        ConfigureLabel(lblReference, "المرجع:")
        ConfigureLabel(lblNotes, "ملاحظات:")

        ' The amount box is read-only and gets the tinted background that ConfigureTextBox gives
        ' read-only boxes.
        ConfigureTextBox(txtAmount, True)
        ConfigureCombo(cmbAccounts)
        ConfigureTextBox(txtReference)
        txtReference.MaxLength = 100
        ConfigureTextBox(txtNotes, False, True)
        txtNotes.MaxLength = 500

        tbl.Controls.Add(lblAmount, 0, 0)
        tbl.Controls.Add(txtAmount, 1, 0)
        tbl.Controls.Add(lblAccount, 0, 1)
        tbl.Controls.Add(cmbAccounts, 1, 1)
        tbl.Controls.Add(lblReference, 0, 2)
        tbl.Controls.Add(txtReference, 1, 2)
        tbl.Controls.Add(lblNotes, 0, 3)
        tbl.Controls.Add(txtNotes, 1, 3)

        Dim actionsPanel As New FlowLayoutPanel()
        actionsPanel.Dock = DockStyle.Fill
        actionsPanel.FlowDirection = FlowDirection.RightToLeft
        actionsPanel.Padding = New Padding(0, 8, 0, 0)

        ConfigureButton(btnOk, "حفظ")
        ConfigureButton(btnCancel, "إلغاء")
        ' Cancel closes the dialog by itself through its DialogResult. OK deliberately has none,
        ' so its click handler can validate before closing.
        btnCancel.DialogResult = DialogResult.Cancel

        AddHandler btnOk.Click, AddressOf btnOk_Click

        actionsPanel.Controls.Add(btnOk)
        actionsPanel.Controls.Add(btnCancel)
        tbl.Controls.Add(actionsPanel, 0, 4)
        tbl.SetColumnSpan(actionsPanel, 2)

        ' Enter routes to btnOk (and its validation) and Esc to btnCancel.
        AcceptButton = btnOk
        CancelButton = btnCancel
    End Sub

    Private Sub ConfigureLabel(target As Label, textValue As String)
        target.Text = textValue
        target.Dock = DockStyle.Fill
        target.TextAlign = ContentAlignment.MiddleLeft
        target.Font = New Font("Tahoma", 10, FontStyle.Bold, GraphicsUnit.Point)
        target.ForeColor = Color.FromArgb(52, 73, 94)
    End Sub

    Private Sub ConfigureTextBox(target As TextBox, Optional isReadOnly As Boolean = False, Optional isMultiline As Boolean = False)
        target.Dock = DockStyle.Fill
        target.ReadOnly = isReadOnly
        target.Multiline = isMultiline
        target.BorderStyle = BorderStyle.FixedSingle
        ' Read-only boxes get a tinted background so they look different from editable ones.
        target.BackColor = If(isReadOnly, Color.FromArgb(249, 244, 214), Color.White)
        target.TextAlign = HorizontalAlignment.Right
        If isMultiline Then target.ScrollBars = ScrollBars.Vertical
    End Sub

    Private Sub ConfigureCombo(target As ComboBox)
        target.Dock = DockStyle.Fill
        target.DropDownStyle = ComboBoxStyle.DropDownList
        target.FlatStyle = FlatStyle.Standard
        target.BackColor = Color.White
    End Sub

    Private Sub ConfigureButton(target As Button, textValue As String)
        target.Text = textValue
        target.Width = 110
        target.Height = 34
        target.Margin = New Padding(8, 0, 0, 0)
    End Sub

    Private Sub BindAccounts(accounts As DataTable)
        ' The old binding is cleared before anything else, so a null table leaves the combo empty.
        ' SelectedAccountId then reads 0, which blocks OK.
        cmbAccounts.DataSource = Nothing
        If accounts Is Nothing Then Return
        ' The table must supply DisplayText and AccountID columns, and SelectedAccountName and
        ' SelectedAccountType additionally read AccountName and AccountType from it.
        cmbAccounts.DisplayMember = "DisplayText"
        cmbAccounts.ValueMember = "AccountID"
        cmbAccounts.DataSource = accounts
        If cmbAccounts.Items.Count > 0 Then
            cmbAccounts.SelectedIndex = 0
        End If
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs)
        ' The dialog stays open with focus on the account list until a positive account ID is
        ' chosen. Only then is OK returned to the caller.
        If SelectedAccountId <= 0 Then
            MessageBox.Show("الرجاء اختيار الحساب أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbAccounts.Focus()
            Return
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
