' Shows a modal dialog that asks for support credentials before an action named by the caller goes
' ahead, and returns True only when the dialog closes with OK. Clicking OK, or pressing Enter,
' runs VerifyAsync. It checks the fields locally, then calls
' LicenseService.VerifySupportCredentials on a worker thread with the purpose given to Confirm. On
' success it sets DialogResult to OK; otherwise it shows the returned error text.
Option Strict On
Imports System.ComponentModel

Public Class frmSupportAuth

    Private ReadOnly _purpose As String

    ''' <summary>
    ''' Cancel, closing the window or a failed check all give False, and Using disposes the form
    ''' once the modal loop ends.
    ''' </summary>
    Public Shared Function Confirm(ByVal owner As IWin32Window, ByVal actionCaption As String, ByVal purpose As String) As Boolean
        Using dlg As New frmSupportAuth(actionCaption, purpose)
            Return dlg.ShowDialog(owner) = DialogResult.OK
        End Using
    End Function

    Private Sub New(ByVal actionCaption As String, ByVal purpose As String)
        _purpose = purpose
        Text = "تأكيد الدعم الفني"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Drawing.Font("Tahoma", 10.0F)
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(370, 270)

        Dim root As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .Padding = New Padding(16)}
        root.Controls.Add(New Label() With {.AutoSize = False, .Width = 330, .Height = 40, .Font = New Drawing.Font("Tahoma", 10.0F, Drawing.FontStyle.Bold), .Text = actionCaption & " يحتاج اسم مستخدم وكلمة مرور الدعم الفني."})
        root.Controls.Add(New Label() With {.Text = "اسم مستخدم الدعم الفني", .AutoSize = True})
        root.Controls.Add(txtUser)
        root.Controls.Add(New Label() With {.Text = "كلمة مرور الدعم الفني", .AutoSize = True})
        root.Controls.Add(txtPassword)
        root.Controls.Add(lblStatus)

        Dim actions As New FlowLayoutPanel() With {.AutoSize = True, .WrapContents = False}
        actions.Controls.Add(btnOk)
        actions.Controls.Add(btnCancel)
        root.Controls.Add(actions)

        Controls.Add(root)
        ' With AcceptButton set, Enter fires the same Click handler added below.
        AcceptButton = btnOk
        CancelButton = btnCancel
        AddHandler btnOk.Click, Async Sub() Await VerifyAsync()
    End Sub

    Private Async Function VerifyAsync() As Task
        ' The user name is trimmed but the password is sent exactly as typed, and an empty value
        ' in either stops here with no server call.
        Dim user = txtUser.Text.Trim
        Dim pass = txtPassword.Text
        If user = "" OrElse pass = "" Then
            lblStatus.Text = "اكتب اسم المستخدم وكلمة المرور."
            Return
        End If

        ' Both buttons are disabled during the call, so a second click or Cancel can't start
        ' another check or close the dialog mid-request.
        btnOk.Enabled = False
        btnCancel.Enabled = False
        UseWaitCursor = True
        lblStatus.ForeColor = Drawing.Color.DimGray
        lblStatus.Text = "جاري التحقق من سيرفر الترخيص..."

        ' Copied to a local so the worker lambda reads only captured locals, not form members.
        Dim purpose = _purpose
        Try
            Dim result = Await Task.Run(Function()
                                            Dim e As String = ""
                                            Dim verified = LicenseService.VerifySupportCredentials(user, pass, purpose, e)
                                            Return New With {.Ok = verified, .Err = e}
                                        End Function)

            ' The form may have been disposed while awaiting, so it is not touched afterwards.
            If IsDisposed Then Return
            If result.Ok Then
                DialogResult = DialogResult.OK
            Else
                lblStatus.ForeColor = Drawing.Color.DarkRed
                lblStatus.Text = result.Err
            End If
        Finally
            ' The password is cleared on every outcome, so each retry needs it typed again.
            txtPassword.Clear()
            If Not IsDisposed Then
                btnOk.Enabled = True
                btnCancel.Enabled = True
                UseWaitCursor = False
            End If
        End Try
    End Function
End Class
