' INTERIM PLACEHOLDERS — not part of the finished program.
' These screens are written by the customers issue (frmCustomerLookup, frmCustomerRequests); they
' stand here only so that the files that name them compile while that work lands, and each one is
' deleted from this file when its real class arrives. This file is deleted when it is empty.

Public Class frmCustomerRequests
    Inherits Form
    Public Sub SetSelectedLookupProduct(productCode As String, productName As String, barcode As String)
        Throw New NotImplementedException("frmCustomerRequests is not written yet.")
    End Sub
End Class
