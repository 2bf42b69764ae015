' Adds to the form a checkbox field that can raise events, a settable string property and a
' parameterless constructor.
Imports ClosedXML.Excel

Partial Public Class frmEmployeeEditor
    Inherits System.Windows.Forms.Form

    Private WithEvents _chkUseInvoiceDiscountLimit As CheckBox

    Public Property CurrentUserId As String

#Disable Warning BC42105
Public Sub New()
#Enable Warning BC42105
        ' Delegates to another constructor, so its setup also runs for parameterless construction.
        Me.New(0, False)
    End Sub
End Class
