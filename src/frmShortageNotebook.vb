' Declares the designer-generated controls and form-level state of a dockable window for stock
' shortages: text boxes and labels for a product's code, name and current quantity, a grid whose
' columns hold one shortage attribute each, and a category filter button. Because the class is
' Partial, these fields are shared with the rest of frmShortageNotebook, which also keeps a table
' of rows and integer codes for the stock-state and ordered filters.
Imports System.ComponentModel
Imports System.Data.SqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmShortageNotebook
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtCurrentQty As TextBox
    Friend WithEvents lblCurrentQty As Label
    Friend WithEvents txtProductName As TextBox
    Friend WithEvents lblProductName As Label
    Friend WithEvents txtProductCode As TextBox
    Friend WithEvents lblProductCode As Label
    ''' <summary>
    ''' Grid columns: the ordered-from-supplier, no-stock, reached-reorder and notebook-entry flags
    ''' are check-box columns, and every other column is a text column.
    ''' </summary>
    Friend WithEvents colReason As DataGridViewTextBoxColumn
    Friend WithEvents colProductCode As DataGridViewTextBoxColumn
    Friend WithEvents colProductName As DataGridViewTextBoxColumn
    Friend WithEvents colProductCategory As DataGridViewTextBoxColumn
    Friend WithEvents colWarehouseName As DataGridViewTextBoxColumn
    Friend WithEvents colCurrentQty As DataGridViewTextBoxColumn
    Friend WithEvents colReorderPoint As DataGridViewTextBoxColumn
    Friend WithEvents colSalesPeriodQty As DataGridViewTextBoxColumn
    Friend WithEvents colAvgDailyConsumption As DataGridViewTextBoxColumn
    Friend WithEvents colOrderedFromSupplier As DataGridViewCheckBoxColumn
    Friend WithEvents colRequestedQty As DataGridViewTextBoxColumn
    Friend WithEvents colReceivedQty As DataGridViewTextBoxColumn
    Friend WithEvents colPendingQty As DataGridViewTextBoxColumn
    Friend WithEvents colSupplierName As DataGridViewTextBoxColumn
    Friend WithEvents colSourceForm As DataGridViewTextBoxColumn
    Friend WithEvents colCreatedAt As DataGridViewTextBoxColumn
    Friend WithEvents colEntryID As DataGridViewTextBoxColumn
    Friend WithEvents colProductID As DataGridViewTextBoxColumn
    Friend WithEvents colWarehouseID As DataGridViewTextBoxColumn
    Friend WithEvents colNotes As DataGridViewTextBoxColumn
    Friend WithEvents colSourceDocumentNo As DataGridViewTextBoxColumn
    Friend WithEvents colCreatedBy As DataGridViewTextBoxColumn
    Friend WithEvents colIsNoStock As DataGridViewCheckBoxColumn
    Friend WithEvents colIsReachedReorder As DataGridViewCheckBoxColumn
    Friend WithEvents colHasNotebookEntry As DataGridViewCheckBoxColumn
    Friend WithEvents btnCategoryFilter As Button

    ''' <summary>
    ''' Shared by all members of the partial class, and Nothing until some code assigns a table.
    ''' </summary>
    Private shortageTable As DataTable

    ''' <summary>
    ''' Stock-state filter codes, where 0 keeps every row, 1 keeps rows with a balance and 2 keeps
    ''' rows without one.
    ''' </summary>
    Private Const StockStateAll As Integer = 0
    Private Const StockStateWithBalance As Integer = 1
    Private Const StockStateWithoutBalance As Integer = 2
    ''' <summary>
    ''' Display text for the category filter's all-categories choice.
    ''' </summary>
    Private Const CategoryFilterAllText As String = "الكل"

    ' Ordered filter (All / Not Ordered / Ordered)
    Private Const OrderedFilterAll As Integer = 0
    ''' <summary>
    ''' Numbered like the stock-state codes, so 0 means no filtering in both.
    ''' </summary>
    Private Const OrderedFilterNotOrdered As Integer = 1
    Private Const OrderedFilterOrdered As Integer = 2

    ''' <summary>
    ''' Nothing until created and assigned elsewhere in the class.
    ''' </summary>
    Private gridContextMenu As ContextMenuStrip
    ''' <summary>
    ''' A Boolean field, so it starts False until code sets it.
    ''' </summary>
    Private _searched As Boolean

End Class
