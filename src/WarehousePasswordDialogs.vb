''' <summary>
''' Asks for a locked warehouse's password. The caller checks it against the stored hash
''' (WarehouseLockHelper.VerifyWarehousePassword); retry shows that the last try was wrong.
''' </summary>
Public Class WarehousePasswordPromptDialog
    Inherits Form

    ''' <summary>
    ''' Masked input whose text the caller reads through Password after the dialog returns OK.
    ''' </summary>
    Private ReadOnly txtPassword As New TextBox() With {.UseSystemPasswordChar = True, .Location = New Point(25, 95), .Size = New Size(330, 26), .Font = New Font("Tahoma", 11)}

    ''' <summary>
    ''' retry only changes the prompt line and turns it red; the dialog itself never checks the
    ''' password.
    ''' </summary>
    Public Sub New(warehouseName As String, retry As Boolean)
        Me.Text = "المخزن مقفول"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ClientSize = New Size(380, 190)

        ' A null warehouse name shows as empty quotes.
        Dim infoLabel As New Label() With {
            .Location = New Point(25, 15),
            .Size = New Size(330, 70),
            .Font = New Font("Tahoma", 10, FontStyle.Bold),
            .Text = "المخزن """ & If(warehouseName, "") & """ مقفول بباسورد." & Environment.NewLine &
                    If(retry, "الباسورد غير صحيح، حاول مرة أخرى:", "أدخل باسورد المخزن:"),
            .ForeColor = If(retry, Color.Firebrick, Color.Black)
        }

        ' Both buttons carry a DialogResult, so clicking either closes the modal dialog with that
        ' result, no handler needed.
        Dim okButton As New Button() With {.DialogResult = DialogResult.OK, .Text = "موافق", .Location = New Point(200, 140), .Size = New Size(90, 32)}
        Dim cancelButton As New Button() With {.DialogResult = DialogResult.Cancel, .Text = "إلغاء", .Location = New Point(90, 140), .Size = New Size(90, 32)}

        Me.Controls.Add(infoLabel)
        Me.Controls.Add(txtPassword)
        Me.Controls.Add(okButton)
        Me.Controls.Add(cancelButton)
        ' Enter presses OK and Escape presses Cancel.
        Me.AcceptButton = okButton
        Me.CancelButton = cancelButton
    End Sub

    ''' <summary>
    ''' The setter lets a caller prefill or clear the box.
    ''' </summary>
    Public Property Password As String
        Get
            Return txtPassword.Text
        End Get
        Set(value As String)
            txtPassword.Text = value
        End Set
    End Property

End Class

''' <summary>
''' Sets a new warehouse password, typed twice. With requireCurrent the current password is asked
''' too and must match currentHash. The length rule is WarehouseLockHelper's (4 or more).
''' </summary>
Public Class WarehouseSetPasswordDialog
    Inherits Form

    Private ReadOnly _requireCurrent As Boolean
    Private ReadOnly _currentHash As String
    ''' <summary>
    ''' txtCurrent is always created but added to the form only when requireCurrent is set;
    ''' otherwise its text is never read.
    ''' </summary>
    Private ReadOnly txtCurrent As New TextBox() With {.UseSystemPasswordChar = True}
    Private ReadOnly txtNew As New TextBox() With {.UseSystemPasswordChar = True}
    Private ReadOnly txtConfirm As New TextBox() With {.UseSystemPasswordChar = True}

    Public Sub New(title As String, warehouseName As String, requireCurrent As Boolean, currentHash As String)
        _requireCurrent = requireCurrent
        _currentHash = If(currentHash, "")
        Me.Text = title
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 10)

        ' y is the running top of the next row: 15 for the title, then 50, and 38 more per shown
        ' field. With requireCurrent, the fields sit at 50, 88 and 126, y ends at 164, the buttons
        ' at 174 and the height at 224. Without it, y ends at 126 and the height at 186.
        Dim y = 15
        Me.Controls.Add(New Label() With {.Location = New Point(20, y), .Size = New Size(360, 24), .Font = New Font("Tahoma", 10, FontStyle.Bold), .Text = "المخزن: " & If(warehouseName, "")})
        y += 35
        For Each entry In {Tuple.Create("الباسورد الحالي:", txtCurrent), Tuple.Create("الباسورد الجديد:", txtNew), Tuple.Create("تأكيد الباسورد:", txtConfirm)}
            If entry.Item2 Is txtCurrent AndAlso Not requireCurrent Then Continue For
            Me.Controls.Add(New Label() With {.Location = New Point(240, y + 3), .Size = New Size(140, 24), .Text = entry.Item1})
            entry.Item2.Location = New Point(20, y)
            entry.Item2.Size = New Size(210, 26)
            Me.Controls.Add(entry.Item2)
            y += 38
        Next

        ' OK has no DialogResult, so a click does not close the form until OkButton_Click has
        ' validated the input.
        Dim okButton As New Button() With {.Text = "حفظ", .Location = New Point(200, y + 10), .Size = New Size(90, 32)}
        Dim cancelButton As New Button() With {.DialogResult = DialogResult.Cancel, .Text = "إلغاء", .Location = New Point(90, y + 10), .Size = New Size(90, 32)}
        AddHandler okButton.Click, AddressOf OkButton_Click
        Me.Controls.Add(okButton)
        Me.Controls.Add(cancelButton)
        ' Enter runs the same click handler, so it is validated too.
        Me.AcceptButton = okButton
        Me.CancelButton = cancelButton
        Me.ClientSize = New Size(400, y + 60)
    End Sub

    ''' <summary>
    ''' Returned as typed with no trimming, even though the length rule counts trimmed characters.
    ''' </summary>
    Public ReadOnly Property NewPassword As String
        Get
            Return txtNew.Text
        End Get
    End Property

    Private Sub OkButton_Click(sender As Object, e As EventArgs)
        ' Passes Nothing for the current password when it is not asked; ValidateInput skips that
        ' check in the same case.
        Dim message = ValidateInput(If(_requireCurrent, txtCurrent.Text, Nothing), txtNew.Text, txtConfirm.Text)
        If message <> "" Then
            MessageBox.Show(Me, message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Setting DialogResult closes the modal dialog with OK.
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>Returns the reason the input is refused, or "" when it is accepted.</summary>
    Friend Function ValidateInput(currentPassword As String, newPassword As String, confirmPassword As String) As String
        ' Checks run in order and the first failure wins, so a wrong current password is reported
        ' even when the new one is also invalid. Being Friend, this can run without showing the
        ' form.
        If _requireCurrent AndAlso Not WarehouseLockHelper.VerifyWarehousePassword(currentPassword, _currentHash) Then
            Return "الباسورد الحالي غير صحيح."
        End If
        ' Length is counted after trimming: "  ab  " counts 2 and is refused, "ab cd" counts 5 and
        ' passes; spaces alone are refused.
        If String.IsNullOrEmpty(newPassword) OrElse newPassword.Trim().Length < 4 Then
            Return "باسورد المخزن يجب ألا يقل عن 4 حروف/أرقام."
        End If
        ' Compares the untrimmed texts, so a trailing space in just one box makes them differ.
        If newPassword <> confirmPassword Then Return "الباسورد وتأكيده غير متطابقين."
        Return ""
    End Function

End Class
