' Declares the child controls, grid columns, timers and private state of a dockable form that
' edits a warehouse inventory audit in a DataGridView. The form inherits its docking behaviour
' from DockContent. Constants and shared colours here are read-only values used across the form's
' instances. The one method, Dispose, releases the designer's component container before handing
' off to the base class.
Imports System.Data.SqlClient
Imports System.Drawing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Container for designer-created components; it stays Nothing unless something is added to it,
    ''' which is why Dispose checks it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlRoot As Panel
    Friend WithEvents pnlTitle As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlActions As Panel
    Friend WithEvents btnNew As Button
    Friend WithEvents btnSaveFinal As Button
    Friend WithEvents btnSaveSuspended As Button
    Friend WithEvents btnRestore As Button
    Friend WithEvents btnAddProduct As Button
    Friend WithEvents btnDeleteRow As Button
    Friend WithEvents btnExportExcel As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents pnlWorkArea As Panel
    Friend WithEvents pnlMeta As Panel
    Friend WithEvents txtAuditId As TextBox
    Friend WithEvents lblAuditId As Label
    Friend WithEvents cmbWarehouse As ComboBox
    Friend WithEvents lblWarehouse As Label
    Friend WithEvents dtpAuditDate As DateTimePicker
    Friend WithEvents lblAuditDate As Label
    Friend WithEvents txtAuditTime As TextBox
    Friend WithEvents lblAuditTime As Label
    Friend WithEvents txtAuditStatus As TextBox
    Friend WithEvents lblAuditStatus As Label
    Friend WithEvents txtScan As TextBox
    Friend WithEvents lblScan As Label
    Friend WithEvents txtNotes As TextBox
    Friend WithEvents chkOnlyExpiryWithBalance As CheckBox
    Friend WithEvents lblNotes As Label
    Friend WithEvents pnlFooter As Panel
    Friend WithEvents lblItemsCount As Label
    Friend WithEvents dgwAudit As DataGridView
    Friend WithEvents tmrClock As Timer
    Friend WithEvents tmrAutoSave As Timer
    Friend WithEvents lblRecentAuditAlert As Label
    Friend WithEvents colProductID As DataGridViewTextBoxColumn
    Friend WithEvents colProductCode As DataGridViewTextBoxColumn
    Friend WithEvents colBarcode As DataGridViewTextBoxColumn
    Friend WithEvents colProductName As DataGridViewTextBoxColumn
    Friend WithEvents colCategory As DataGridViewComboBoxColumn
    Friend WithEvents colUnitName As DataGridViewComboBoxColumn
    Friend WithEvents colCurrentQty As DataGridViewTextBoxColumn
    Friend WithEvents colNewQty As DataGridViewTextBoxColumn
    Friend WithEvents colDifference As DataGridViewTextBoxColumn
    Friend WithEvents colCurrentExpiry As DataGridViewTextBoxColumn
    Friend WithEvents colNewExpiry As DataGridViewTextBoxColumn
    Friend WithEvents colSellingPrice As DataGridViewTextBoxColumn
    Friend WithEvents colSellingPriceBase As DataGridViewTextBoxColumn
    Friend WithEvents colUnitLevel As DataGridViewTextBoxColumn
    Friend WithEvents colCurrentQtyBase As DataGridViewTextBoxColumn
    Friend WithEvents colNewQtyBase As DataGridViewTextBoxColumn
    Friend WithEvents colOriginalCategory As DataGridViewTextBoxColumn

    ''' <summary>
    ''' Fixed Arabic text kept as one constant, so every place that reads it gets the same value.
    ''' </summary>
    Private Const PeriodicInventoryAdjustmentReason As String = "الجرد الدوري"

    ''' <summary>
    ''' Starts as False, like any Boolean field, until code in the form sets it.
    ''' </summary>
    Private _validatingFinalSave As Boolean
    ''' <summary>
    ''' Nullable, so Nothing means no warehouse value has been stored yet, as distinct from any real
    ''' Integer id.
    ''' </summary>
    Private _lastWarehouseId As Integer?
    Private _scannerSourceControl As Control
    Private _auditGridContextMenu As ContextMenuStrip
    Private _editAuditProductMenuItem As ToolStripMenuItem
    Private _copyAuditRowMenuItem As ToolStripMenuItem
    Private _setAllNewQtyZeroMenuItem As ToolStripMenuItem
    Private _deleteZeroNewQtyRowsMenuItem As ToolStripMenuItem
    Private _initialWarehouseId As Integer?
    ''' <summary>
    ''' Both scanner constants are compile-time values, 120 and 3, and cannot change at run time.
    ''' </summary>
    Private Const ScannerCharThresholdMs As Integer = 120
    Private Const ScannerMinCodeLength As Integer = 3
    ''' <summary>
    ''' Light green, RGB 198, 239, 206; the selection colour below, RGB 112, 173, 71, is darker.
    ''' </summary>
    Private Shared ReadOnly RecentAuditRowBackColor As Color = Color.FromArgb(198, 239, 206)
    Private Shared ReadOnly RecentAuditRowSelectionBackColor As Color = Color.FromArgb(112, 173, 71)

    Private Const UnitSellingPriceColumnName As String = "colUnitSellingPrice"
    ''' <summary>
    ''' Shared, so a single counter starting at 0 serves every instance of the form in the process
    ''' rather than one per window.
    ''' </summary>
    Private Shared _auditDocumentCounter As Integer = 0

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' disposing is False when the call comes from finalization, so managed components are
            ' released only on an explicit Dispose.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Inside Finally, so the base DockContent is disposed even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
