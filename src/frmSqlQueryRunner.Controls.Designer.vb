Partial Class frmSqlQueryRunner
    Inherits System.Windows.Forms.Form

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabSqlRunner As System.Windows.Forms.TabPage
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents dgwResult As System.Windows.Forms.DataGridView
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents lblHint As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnExecute As System.Windows.Forms.Button
    Friend WithEvents txtQuery As System.Windows.Forms.TextBox
    Friend WithEvents tabStockIssues As System.Windows.Forms.TabPage
    Friend WithEvents pnlStockGridHost As System.Windows.Forms.Panel
    Friend WithEvents dgwStockIssues As System.Windows.Forms.DataGridView
    Friend WithEvents pnlStockActionBar As System.Windows.Forms.Panel
    Friend WithEvents lblStockIssuesStatus As System.Windows.Forms.Label
    Friend WithEvents btnRefreshStockIssues As System.Windows.Forms.Button
    Friend WithEvents btnSafeRepairStockIssues As System.Windows.Forms.Button

    Friend WithEvents pnlStockSummary As System.Windows.Forms.Panel
    Friend WithEvents pnlRepairableSummary As System.Windows.Forms.Panel
    Friend WithEvents lblRepairableCount As System.Windows.Forms.Label
    Friend WithEvents lblRepairableTitle As System.Windows.Forms.Label
    Friend WithEvents pnlMovementNegativeSummary As System.Windows.Forms.Panel
    Friend WithEvents lblMovementNegativeCount As System.Windows.Forms.Label
    Friend WithEvents lblMovementNegativeTitle As System.Windows.Forms.Label
    Friend WithEvents pnlTempNegativeSummary As System.Windows.Forms.Panel
    Friend WithEvents lblTempNegativeCount As System.Windows.Forms.Label
    Friend WithEvents lblTempNegativeTitle As System.Windows.Forms.Label
    Friend WithEvents pnlStockHeader As System.Windows.Forms.Panel
    Friend WithEvents lblStockIssuesSubtitle As System.Windows.Forms.Label
    Friend WithEvents lblStockIssuesTitle As System.Windows.Forms.Label
    Friend WithEvents colIssueType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSafeRepairState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProductCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProductName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colBarcode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colExpiryDateText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTempQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMovementQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDifferenceQty As System.Windows.Forms.DataGridViewTextBoxColumn

    Friend WithEvents colSuggestedAction As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnexportexcel As System.Windows.Forms.Button
    Friend WithEvents btnsetstock0 As System.Windows.Forms.Button

    Friend WithEvents tabStockComparison As System.Windows.Forms.TabPage
    Friend WithEvents pnlComparisonGridHost As System.Windows.Forms.Panel
    Friend WithEvents dgwStockComparison As System.Windows.Forms.DataGridView
    Friend WithEvents colComparisonDifferenceType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComparisonRootCause As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComparisonSafeStep As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComparisonProductCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComparisonProductName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComparisonBarcode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComparisonExpiryDateText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComparisonTempQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComparisonMovementQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComparisonDifferenceQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlComparisonActionBar As System.Windows.Forms.Panel
    Friend WithEvents btnOpenSafeSyncQueryInSql As System.Windows.Forms.Button
    Friend WithEvents btnOpenComparisonQueryInSql As System.Windows.Forms.Button
    Friend WithEvents btnExportStockComparison As System.Windows.Forms.Button
    Friend WithEvents btnRefreshStockComparison As System.Windows.Forms.Button
    Friend WithEvents cboStockComparisonFilter As System.Windows.Forms.ComboBox
    Friend WithEvents lblStockComparisonFilter As System.Windows.Forms.Label
    Friend WithEvents lblStockComparisonStatus As System.Windows.Forms.Label

    Friend WithEvents pnlComparisonSummary As System.Windows.Forms.Panel
    Friend WithEvents pnlComparisonUnsafeSummary As System.Windows.Forms.Panel
End Class
