''' <summary>
''' Edit dialog for one punch: SetPunch preloads it, SavePunch validates it, and the caller reads
''' PunchTime, PunchState and ChangeReason after an OK result.
''' </summary>
Public Class frmZkPunchEdit

    Public Sub SetPunch(employee As String, stamp As Date, state As Integer)
        lblEmployee.Text = employee
        dtpPunch.Value = stamp
        ' States outside 0 to 5, such as 7, become -1, which forces the user to pick a state
        ' before saving.
        cmbState.SelectedIndex = If(state >= 0 AndAlso state <= 5, state, -1)
    End Sub

    Public ReadOnly Property PunchTime As Date
        Get
            Return dtpPunch.Value
        End Get
    End Property

    Public ReadOnly Property PunchState As Integer
        Get
            Return cmbState.SelectedIndex
        End Get
    End Property

    Public ReadOnly Property ChangeReason As String
        Get
            Return txtReason.Text.Trim()
        End Get
    End Property

    Private Sub SavePunch() Handles btnSave.Click
        ' ChangeReason is trimmed, so a reason of only spaces counts as empty.
        If ChangeReason = "" OrElse PunchState < 0 Then
            MessageBox.Show("اختر نوع الحركة واكتب سبب الإضافة أو التعديل.")
            Exit Sub
        End If

        If PunchTime > Date.Now Then
            MessageBox.Show("لا يمكن تسجيل بصمة في المستقبل.")
            Exit Sub
        End If

        ' Setting OK closes a modally shown form, while a failed check leaves it open.
        DialogResult = DialogResult.OK
    End Sub
End Class
