' Declares a docking-panel form's state flags and builds several controls in code: an
' ordered-status drop-down list with its white caption, a row-colours button and a details-panel
' toggle button, each styled inline. Construction runs the designer setup, and disposal releases
' the designer's component container before the base cleanup.
Partial Public Class frmShortageNotebook
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private warehouseFilterLoading As Boolean = False
    Private categoryFilterLoading As Boolean = False
    Private detailsLoading As Boolean = False
    Private screenInitialized As Boolean = False
    Private suspendSearch As Boolean = False
    ''' <summary>
    ''' Starts at -1, which is not a valid list index, alongside an Unchecked default state on the
    ''' next field.
    ''' </summary>
    Private pendingCategoryItemIndex As Integer = -1
    Private pendingCategoryCheckState As CheckState = CheckState.Unchecked

    ' فلتر "الطلب"
    Private ReadOnly cmbOrderedFilter As New ComboBox With {
        .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120,
        .RightToLeft = RightToLeft.Yes,
        .Anchor = AnchorStyles.Top Or AnchorStyles.Left}
    Private ReadOnly lblOrderedFilter As New Label With {
        .Text = "الطلب :", .AutoSize = True, .ForeColor = Color.White, .BackColor = Color.Transparent,
        .Anchor = AnchorStyles.Top Or AnchorStyles.Left}
    Private orderedSaving As Boolean = False
    Private ReadOnly btnColors As New Button With {
        .Text = "ألوان الصفوف ▾", .AutoSize = True, .FlatStyle = FlatStyle.Flat,
        .ForeColor = Color.White, .BackColor = Color.DarkSlateGray, .Cursor = Cursors.Hand,
        .Anchor = AnchorStyles.Top Or AnchorStyles.Left}
    ' زر إظهار / إخفاء لوحة تفاصيل الصنف
    Private ReadOnly btnToggleDetails As New Button With {
        .Text = "◀ متابعة الصنف", .AutoSize = True, .Height = 28, .FlatStyle = FlatStyle.Flat,
        .BackColor = Color.SteelBlue, .ForeColor = Color.White, .Cursor = Cursors.Hand}

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if releasing components throws.
        Try
            ' Components are released only when disposing is True, not when Dispose is called with
            ' False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
