Partial Class frmIncomingCallLog
    Inherits System.Windows.Forms.Form

    Private ReadOnly callsGrid As New DataGridView
    Private ReadOnly refreshButton As New Button
    Private ReadOnly openCustomerButton As New Button

End Class
