' Declares the controls and state of a Windows Forms window that groups stock diagnostics into
' tabs. There are count summaries for a stock comparison, and a stock doctor tab with a lookup
' box, action buttons, balance summaries and two grids. A legacy reconciliation tab holds search,
' grid, status and log controls. Comparison and stock doctor controls are declared WithEvents, so
' handlers can bind to them with Handles clauses. The legacy reconciliation controls are plain
' Private fields, so any event wiring for them needs AddHandler. Loaded results live in form-level
' DataTable fields that start as Nothing, beside two Boolean flags that start as False.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSqlQueryRunner
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Comparison summaries pair a title label with a count label for unsafe, movement-only,
    ''' temp-only and difference rows, and panels host the last three pairs.
    ''' </summary>
    Friend WithEvents lblStockComparisonUnsafeCount As System.Windows.Forms.Label
    Friend WithEvents lblComparisonUnsafeTitle As System.Windows.Forms.Label
    Friend WithEvents pnlComparisonMovementOnlySummary As System.Windows.Forms.Panel
    Friend WithEvents lblStockComparisonMovementOnlyCount As System.Windows.Forms.Label
    Friend WithEvents lblComparisonMovementOnlyTitle As System.Windows.Forms.Label
    Friend WithEvents pnlComparisonTempOnlySummary As System.Windows.Forms.Panel
    Friend WithEvents lblStockComparisonTempOnlyCount As System.Windows.Forms.Label
    Friend WithEvents lblComparisonTempOnlyTitle As System.Windows.Forms.Label
    Friend WithEvents pnlComparisonDiffSummary As System.Windows.Forms.Panel
    Friend WithEvents lblStockComparisonDiffCount As System.Windows.Forms.Label
    Friend WithEvents lblComparisonDiffTitle As System.Windows.Forms.Label
    Friend WithEvents pnlComparisonHeader As System.Windows.Forms.Panel
    Friend WithEvents lblComparisonSubtitle As System.Windows.Forms.Label
    Friend WithEvents lblComparisonTitle As System.Windows.Forms.Label
    ''' <summary>
    ''' The stock doctor tab stacks a header, balance summary panels, an action bar with the lookup
    ''' box, a product caption, and separate hosts for the summary and movements grids.
    ''' </summary>
    Friend WithEvents tabStockDoctor As System.Windows.Forms.TabPage
    Friend WithEvents pnlStockDoctorMovementsGridHost As System.Windows.Forms.Panel
    Friend WithEvents dgwStockDoctorMovements As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Movement columns hold both a plain quantity and a signed quantity next to a running balance,
    ''' so a row can show the change and the balance reached after it.
    ''' </summary>
    Friend WithEvents colDoctorMovementDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorMovementTypeText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorSignedQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorRunningBalance As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorWarehouseName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorMovementBarcode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorMovementExpiryDateText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorReferenceNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorReferenceId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlStockDoctorSummaryGridHost As System.Windows.Forms.Panel
    Friend WithEvents dgwStockDoctorSummary As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Summary columns set a temp quantity beside a movement quantity, with a difference column, a
    ''' state text and a suggested action for each barcode and expiry row.
    ''' </summary>
    Friend WithEvents colDoctorBarcode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorExpiryDateText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorTempQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorMovementQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorDifferenceQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorStateText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDoctorSuggestedAction As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlStockDoctorProductCaption As System.Windows.Forms.Panel
    Friend WithEvents lblStockDoctorProductCaption As System.Windows.Forms.Label
    Friend WithEvents pnlStockDoctorActionBar As System.Windows.Forms.Panel
    Friend WithEvents btnOpenStockDoctorQueryInSql As System.Windows.Forms.Button
    Friend WithEvents btnSyncStockDoctorTemp As System.Windows.Forms.Button
    Friend WithEvents btnAnalyzeStockDoctor As System.Windows.Forms.Button
    Friend WithEvents txtStockDoctorLookup As System.Windows.Forms.TextBox
    Friend WithEvents lblStockDoctorStatus As System.Windows.Forms.Label
    Friend WithEvents pnlStockDoctorSummary As System.Windows.Forms.Panel
    Friend WithEvents pnlStockDoctorNegativeSummary As System.Windows.Forms.Panel
    Friend WithEvents lblStockDoctorNegativeSteps As System.Windows.Forms.Label
    Friend WithEvents lblStockDoctorNegativeTitle As System.Windows.Forms.Label
    Friend WithEvents pnlStockDoctorTempSummary As System.Windows.Forms.Panel
    Friend WithEvents lblStockDoctorTempBalance As System.Windows.Forms.Label
    Friend WithEvents lblStockDoctorTempTitle As System.Windows.Forms.Label
    Friend WithEvents pnlStockDoctorMovementSummary As System.Windows.Forms.Panel
    Friend WithEvents lblStockDoctorMovementBalance As System.Windows.Forms.Label
    Friend WithEvents lblStockDoctorMovementTitle As System.Windows.Forms.Label
    Friend WithEvents pnlStockDoctorHeader As System.Windows.Forms.Panel
    Friend WithEvents lblStockDoctorSubtitle As System.Windows.Forms.Label
    Friend WithEvents lblStockDoctorTitle As System.Windows.Forms.Label

    ''' <summary>
    ''' As a Const, this string is fixed at compile time and is the same for every run of the form.
    ''' </summary>
    Private Const AccessPassword As String = "CHANGE_ME_ACCESS_PASSWORD"
    ''' <summary>
    ''' Arabic issue-type labels: one marks a negative current balance, the other a balance that
    ''' falls below zero partway through the movement sequence.
    ''' </summary>
    Private Const IssueTypeNegativeCurrent As String = "رصيد حالي سالب"
    Private Const IssueTypeNegativeStep As String = "هبوط تحت الصفر أثناء التسلسل"
    ''' <summary>
    ''' Starts as False when the form is created.
    ''' </summary>
    Private accessGranted As Boolean
    ''' <summary>
    ''' These DataTable fields start as Nothing, so code that reads one before any result has been
    ''' loaded gets a null reference.
    ''' </summary>
    Private _stockIssuesTable As DataTable
    Private _stockComparisonTable As DataTable
    ''' <summary>
    ''' Integer field that starts at 0.
    ''' </summary>
    Private _stockDoctorProductId As Integer
    Private _stockDoctorSummaryTable As DataTable
    Private _stockDoctorMovementsTable As DataTable
    Private _legacyReconciliationTable As DataTable
    ''' <summary>
    ''' Starts as False and is kept next to the legacy reconciliation controls that follow it.
    ''' </summary>
    Private _legacyReconciliationTabInitialized As Boolean
    ''' <summary>
    ''' Without WithEvents, these control fields stay Nothing until code assigns them, and Handles
    ''' clauses cannot target them.
    ''' </summary>
    Private tabLegacyReconciliation As System.Windows.Forms.TabPage
    Private pnlLegacyReconciliationHeader As System.Windows.Forms.Panel
    Private lblLegacyReconciliationTitle As System.Windows.Forms.Label
    Private lblLegacyReconciliationSubtitle As System.Windows.Forms.Label
    Private pnlLegacyReconciliationActionBar As System.Windows.Forms.Panel
    Private btnRefreshLegacyReconciliation As System.Windows.Forms.Button
    Private btnFixSelectedLegacyReconciliation As System.Windows.Forms.Button
    Private btnFixAllLegacyReconciliation As System.Windows.Forms.Button
    Private pnlLegacyReconciliationControls As System.Windows.Forms.Panel
    Private lblLegacyReconciliationSearch As System.Windows.Forms.Label
    Private txtLegacyReconciliationSearch As System.Windows.Forms.TextBox
    Private btnClearLegacyReconciliationSearch As System.Windows.Forms.Button
    Private lblLegacyReconciliationStatus As System.Windows.Forms.Label
    Private pnlLegacyReconciliationGridHost As System.Windows.Forms.Panel
    Private dgwLegacyReconciliation As System.Windows.Forms.DataGridView
    Private pnlLegacyReconciliationLogHost As System.Windows.Forms.Panel
    Private lblLegacyReconciliationLogTitle As System.Windows.Forms.Label
    ''' <summary>
    ''' Log text box for the legacy reconciliation tab, placed in its own host panel under a title
    ''' label.
    ''' </summary>
    Private txtLegacyReconciliationLog As System.Windows.Forms.TextBox

End Class
