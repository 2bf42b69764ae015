' Mono's Windows Forms has no Control.DeviceDpi (a .NET Framework 4.7 member); the delivery-status
' filter's width reads it, so on this form it is the DPI the form's own graphics report.
Partial Public Class frmSuspendedSalesInvoices
    Private Shadows ReadOnly Property DeviceDpi As Integer
        Get
            Using g = CreateGraphics()
                Return CInt(g.DpiX)
            End Using
        End Get
    End Property
End Class
