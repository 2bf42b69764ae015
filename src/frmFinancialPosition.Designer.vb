Partial Class frmFinancialPosition
    Inherits Form

    Private ReadOnly pnlHeader As Panel
    Private ReadOnly pnlActions As FlowLayoutPanel
    Private ReadOnly tblSummary As TableLayoutPanel
    Private ReadOnly btnRefresh As Button
    Private ReadOnly btnExportExcel As Button
    Private ReadOnly dgvPosition As DataGridView
    Private ReadOnly lblNotes As Label
    Private ReadOnly lblAssetsValue As Label
    Private ReadOnly lblLiabilitiesValue As Label
    Private ReadOnly lblNetValue As Label
End Class
