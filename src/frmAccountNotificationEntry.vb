' Records one account notification, which adds to or deducts from a chosen entity's balance and
' saves it as a finance movement against a fixed notification-settlement counterpart. On load it
' checks three schemas in turn and closes the form if any check fails. It then binds the type and
' reason lists under `_isLoading`, loads the entities for the selected type and shows a balance
' preview. Later changes to type, entity, amount or direction refresh the preview. Save checks the
' inputs, builds a `FinanceMovementSaveRequest` and closes with OK only when the helper reports
' success.
Imports System.Data.SqlClient

Public Class frmAccountNotificationEntry
    ''' <summary>
    ''' Trimmed once here and sent as `UserId` on every saved request. It stays empty when the
    ''' caller passes nothing.
    ''' </summary>
    Private ReadOnly _currentUserId As String
    ''' <summary>
    ''' While True, the change handlers exit at once, so setting the default values on load does not
    ''' reload entities or query balances halfway through.
    ''' </summary>
    Private _isLoading As Boolean

    ''' <summary>
    ''' Holds the values read from the selected entity row. `EntityId` stays Nothing unless the
    ''' row's ID parses to a positive integer. Code and name stay empty when nothing is selected.
    ''' </summary>
    Private Class SelectedEntityInfo
        Public Property EntityId As Integer?
        Public Property EntityCode As String = ""
        Public Property EntityName As String = ""
    End Class

    Public Sub New(Optional currentUserId As String = "")
        ' `If(..., "")` turns Nothing into an empty string, so `Trim` never runs on Nothing.
        _currentUserId = If(currentUserId, "").Trim()

        InitializeComponent()
    End Sub

    Private Sub frmAccountNotificationEntry_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any failed schema check closes the form before a control is bound. The later schema
        ' checks do not run after an earlier one fails.
        If Not FinanceAccountHelper.EnsureFinanceAccountSchema(cs) Then
            Me.Close()
            Exit Sub
        End If
        If Not PosShiftHelper.EnsurePosShiftSchema(cs) Then
            Me.Close()
            Exit Sub
        End If
        If Not FinanceMovementHelper.EnsureFinanceMovementSchema(cs) Then
            Me.Close()
            Exit Sub
        End If

        _isLoading = True
        BindTypeCombo()
        BindReasonCombo()
        dtpMovementDate.Value = DateTime.Now
        rdoAddition.Checked = True
        nudAmount.Value = 0D
        txtNotes.Clear()
        _isLoading = False

        ReloadEntityCombo()
        UpdateBalancePreview()
    End Sub

    Private Sub BindTypeCombo()
        Dim options As DataTable = FinanceMovementHelper.GetAccountNotificationTypeOptions()
        cmbType.DataSource = options
        cmbType.DisplayMember = "DisplayText"
        cmbType.ValueMember = "TypeKey"
        ' The first type is selected only when the list has rows. Otherwise `GetSelectedTypeKey`
        ' returns "" and the entity list is loaded for an empty key.
        If cmbType.Items.Count > 0 Then cmbType.SelectedIndex = 0
    End Sub

    Private Sub BindReasonCombo()
        cmbReason.Items.Clear()
        ' `ConvertAll` boxes each reason string so the array matches the Object array that
        ' `AddRange` takes.
        cmbReason.Items.AddRange(Array.ConvertAll(FinanceMovementHelper.GetAccountNotificationReasonOptions(), Function(item As String) CObj(item)))
        If cmbReason.Items.Count > 0 Then cmbReason.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Prefers `SelectedValue` when it is already a string. Otherwise it reads `TypeKey` from the
    ''' bound `DataRowView`, and it returns "" when neither is available.
    ''' </summary>
    Private Function GetSelectedTypeKey() As String
        If TypeOf cmbType.SelectedValue Is String Then
            Return DirectCast(cmbType.SelectedValue, String).Trim()
        End If

        Dim selected = TryCast(cmbType.SelectedItem, DataRowView)
        If selected IsNot Nothing Then
            Return selected("TypeKey").ToString().Trim()
        End If

        Return ""
    End Function

    Private Function GetSelectedEntityInfo() As SelectedEntityInfo
        Dim info As New SelectedEntityInfo()
        Dim selected = TryCast(cmbEntity.SelectedItem, DataRowView)
        If selected Is Nothing Then Return info

        Dim parsedId As Integer = 0
        ' A failed parse leaves 0, so "12" gives `EntityId` 12, while "" or "abc" leave it
        ' Nothing.
        Integer.TryParse(selected("EntityID").ToString(), parsedId)
        If parsedId > 0 Then info.EntityId = parsedId

        info.EntityCode = selected("EntityCode").ToString().Trim()
        info.EntityName = selected("EntityName").ToString().Trim()
        Return info
    End Function

    Private Sub ReloadEntityCombo()
        ' The entity list depends on the type key. Each call replaces the `DataSource`, and
        ' setting `SelectedIndex` can fire the entity handler and its preview.
        Dim items As DataTable = FinanceMovementHelper.GetFinanceMovementEntities(cs, GetSelectedTypeKey())
        cmbEntity.DataSource = items
        cmbEntity.DisplayMember = "DisplayText"
        cmbEntity.ValueMember = "EntityID"
        If cmbEntity.Items.Count > 0 Then cmbEntity.SelectedIndex = 0
    End Sub

    Private Function IsAdditionMode() As Boolean
        Return rdoAddition.Checked
    End Function

    Private Function GetCurrentBalanceValue() As Decimal
        Dim entity = GetSelectedEntityInfo()
        Return FinanceMovementHelper.GetFinanceMovementBalanceValue(cs, GetSelectedTypeKey(), entity.EntityId, entity.EntityCode)
    End Function

    Private Sub UpdateBalancePreview()
        Dim entity = GetSelectedEntityInfo()
        Dim typeKey As String = GetSelectedTypeKey()
        Dim currentBalance As Decimal = FinanceMovementHelper.GetFinanceMovementBalanceValue(cs, typeKey, entity.EntityId, entity.EntityCode)
        Dim resultBalance As Decimal

        ' The preview does the arithmetic locally. With a current balance of 500 and an amount of
        ' 120, addition shows 620.00 and deduction shows 380.00. A result below zero is shown as
        ' it is.
        If IsAdditionMode() Then
            resultBalance = currentBalance + nudAmount.Value
        Else
            resultBalance = currentBalance - nudAmount.Value
        End If

        ' The current-balance label text comes from the helper, while the result label uses the
        ' number computed above.
        lblCurrentBalanceValue.Text = FinanceMovementHelper.GetFinanceMovementBalanceText(cs, typeKey, entity.EntityId, entity.EntityCode, "الرصيد الحالي")
        lblResultBalanceValue.Text = "الرصيد بعد الإشعار: " & resultBalance.ToString("N2")
    End Sub

    Private Sub cmbType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbType.SelectedIndexChanged
        If _isLoading Then Exit Sub
        ReloadEntityCombo()
        UpdateBalancePreview()
    End Sub

    Private Sub cmbEntity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEntity.SelectedIndexChanged
        If _isLoading Then Exit Sub
        UpdateBalancePreview()
    End Sub

    Private Sub nudAmount_ValueChanged(sender As Object, e As EventArgs) Handles nudAmount.ValueChanged
        If _isLoading Then Exit Sub
        UpdateBalancePreview()
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so switching direction fires it once for each button.
    ''' </summary>
    Private Sub rdoAddition_CheckedChanged(sender As Object, e As EventArgs) Handles rdoAddition.CheckedChanged, rdoDeduction.CheckedChanged
        If _isLoading Then Exit Sub
        UpdateBalancePreview()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim entity = GetSelectedEntityInfo()
        ' An empty name counts as no entity selected, because `GetSelectedEntityInfo` leaves it
        ' empty when there is no row.
        If entity.EntityName = "" Then
            MessageBox.Show("الرجاء اختيار الجهة أولاً.", "الإشعارات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            cmbEntity.Focus()
            Exit Sub
        End If

        ' The amount must be positive. Direction comes only from the radio buttons, never from the
        ' amount's sign.
        If nudAmount.Value <= 0D Then
            MessageBox.Show("الرجاء إدخال قيمة الإشعار أكبر من صفر.", "الإشعارات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            nudAmount.Focus()
            Exit Sub
        End If

        If cmbReason.Text.Trim() = "" Then
            MessageBox.Show("الرجاء إدخال سبب الإشعار.", "الإشعارات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            cmbReason.Focus()
            Exit Sub
        End If

        ' The check runs only when the trimmed reason text exactly matches this value, whether the
        ' text was typed or picked from the list.
        If cmbReason.Text.Trim() = "خطأ سابق" Then
            ' «خطأ سابق» بيصحّح رصيد اتنقل قبل بداية الحسابات، وده بيتسجل على فروق حساب
            ' بداية المدة. تاريخ بعيد بيعمل تضخيم مرفوض، فبنتحقّق ورا الكواليس.
            Try
                ' When the table is missing, the query returns NULL and the check passes. The
                ' empty Catch below ignores any read error, so the save continues without the
                ' check.
                Dim cut As DataTable = AccountingJournalHelper.ReadAccountingTable(cs, "IF OBJECT_ID('dbo.AccountingCutover','U') IS NULL SELECT CAST(NULL AS datetime) ELSE SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1")
                ' The check compares calendar dates only. If StartDate is day 0, a date on day 30
                ' is allowed and day 31 is blocked.
                If cut.Rows.Count = 1 AndAlso Not IsDBNull(cut.Rows(0)(0)) AndAlso
                   dtpMovementDate.Value.Date > CDate(cut.Rows(0)(0)).Date.AddDays(30) Then
                    MessageBox.Show("«خطأ سابق» بيصحّح رصيد اتنقل قبل بداية الحسابات (" &
                                    CDate(cut.Rows(0)(0)).ToString("yyyy/MM/dd") & ")، وبيتسجل على الفروق الافتتاحية." & vbCrLf &
                                    "التاريخ ده بعد البداية بأكتر من 30 يوم: صحّح المستند الأصلي (الفاتورة أو السند)، أو اختار سبب تاني زي «تسوية رصيد».",
                                    "الإشعارات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    cmbReason.Focus()
                    Exit Sub
                End If
            Catch
            End Try
        End If

        ' Amount is always positive here. `OperationName` records the direction.
        Dim request As New FinanceMovementSaveRequest With {
            .MovementDate = dtpMovementDate.Value,
            .OperationName = If(IsAdditionMode(), "إضافة", "خصم"),
            .Reason = cmbReason.Text.Trim(),
            .Amount = nudAmount.Value,
            .Notes = txtNotes.Text.Trim(),
            .UserId = _currentUserId
        }

        ' For an addition, value moves from the fixed OTHER counterpart to the selected entity.
        ' For a deduction, the two sides swap. The counterpart never gets an EntityId.
        If IsAdditionMode() Then
            request.FromTypeKey = "OTHER"
            request.FromEntityCode = "ACCOUNT-NOTIFICATION"
            request.FromEntityName = "تسوية إشعارات"
            request.ToTypeKey = GetSelectedTypeKey()
            request.ToEntityId = entity.EntityId
            request.ToEntityCode = entity.EntityCode
            request.ToEntityName = entity.EntityName
        Else
            request.FromTypeKey = GetSelectedTypeKey()
            request.FromEntityId = entity.EntityId
            request.FromEntityCode = entity.EntityCode
            request.FromEntityName = entity.EntityName
            request.ToTypeKey = "OTHER"
            request.ToEntityCode = "ACCOUNT-NOTIFICATION"
            request.ToEntityName = "تسوية إشعارات"
        End If

        ' On failure the form stays open with its inputs, so the user can correct them and save
        ' again.
        Dim result As FinanceMovementSaveResult = FinanceMovementHelper.SaveFinanceMovement(cs, request)
        If Not result.Success Then
            MessageBox.Show(result.Message, "الإشعارات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        MessageBox.Show(result.Message, "الإشعارات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Setting `DialogResult` to OK tells a caller using `ShowDialog` that a movement was
        ' saved.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Cancel closes with `DialogResult.Cancel`, so the caller can tell nothing was saved.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
