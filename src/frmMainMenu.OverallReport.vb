' The overall profit report (screen key overall_report): frmReport shows rptOverall, with the
' database logon applied when the form loads.
Partial Class frmMainMenu
    Private Sub الارباحToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles الارباحToolStripMenuItem.Click
        If Not HasScreenPermission("overall_report", الارباحToolStripMenuItem.Text) Then Return
        Dim report As New frmReport()
        report.CrystalReportViewer1.ReportSource = New rptOverall()
        ShowScreen(report)
    End Sub
End Class
