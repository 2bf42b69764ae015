Partial Class frmAccountingClientStart
    Inherits System.Windows.Forms.Form
End Class
