Partial Public Class frmBranchStockTransfer

    Private ReadOnly lblWho As Label
    Private ReadOnly tabs As TabControl
    Private ReadOnly tabSend As TabPage
    Private ReadOnly tabList As TabPage

    ' إرسال
    Private ReadOnly cmbFrom As ComboBox
    Private ReadOnly cmbTo As ComboBox
    Private ReadOnly txtNotes As TextBox
    Private ReadOnly btnSend As Button
    Private ReadOnly txtSearch As TextBox
    Private ReadOnly txtQty As TextBox
    Private ReadOnly cmbUnit As ComboBox
    Private ReadOnly chkFefo As CheckBox
    Private ReadOnly btnAdd As Button
    Private ReadOnly btnRemove As Button
    Private ReadOnly gridProducts As DataGridView
    Private ReadOnly gridExpiry As DataGridView
    Private ReadOnly gridDraft As DataGridView
    Private ReadOnly lblDraft As Label

    ' الاستلام
    Private ReadOnly gridTransfers As DataGridView
    Private ReadOnly gridLines As DataGridView
    Private ReadOnly cmbInto As ComboBox
    Private ReadOnly txtReceiveNote As TextBox
    Private ReadOnly btnReceiveAll As Button
    Private ReadOnly btnReceiveTyped As Button
    Private ReadOnly btnRejectAll As Button
    Private ReadOnly btnRefresh As Button
    Private ReadOnly lblStatus As Label

End Class
