Partial Class frmSupportAuth
    Inherits Form

    Private ReadOnly txtUser As New TextBox() With {.Width = 300}
    Private ReadOnly txtPassword As New TextBox() With {.Width = 300, .UseSystemPasswordChar = True}
    Private ReadOnly btnOk As New Button() With {.Text = "تحقق", .Width = 110, .Height = 32}
    Private ReadOnly btnCancel As New Button() With {.Text = "إلغاء", .Width = 110, .Height = 32, .DialogResult = DialogResult.Cancel}
    Private ReadOnly lblStatus As New Label() With {.AutoSize = False, .Width = 330, .Height = 44, .ForeColor = Drawing.Color.DarkRed}
End Class
