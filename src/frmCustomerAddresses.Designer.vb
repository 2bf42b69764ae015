Partial Class frmCustomerAddresses
    Inherits System.Windows.Forms.Form

    Private ReadOnly _grid As New DataGridView()
    Private ReadOnly _btnOk As New Button()
    Private ReadOnly _btnCancel As New Button()
    Private ReadOnly _btnDelete As New Button()
    Private ReadOnly _hint As New Label()
End Class
