Partial Class frmBranchStockRequest
    Inherits System.Windows.Forms.Form

    Private ReadOnly lblWho As New Label() With {
        .AutoSize = False, .Dock = DockStyle.Top, .Height = 26,
        .Font = New Font("Tahoma", 10, FontStyle.Bold), .ForeColor = Color.Navy,
        .TextAlign = ContentAlignment.MiddleRight}

    Private ReadOnly tabs As New TabControl() With {.Dock = DockStyle.Fill, .RightToLeftLayout = True}
    Private ReadOnly tabNew As New TabPage("طلب جديد")
    Private ReadOnly tabList As New TabPage("الطلبات")

    ' --- تبويب الطلب الجديد ---
    Private ReadOnly cmbTo As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 180}
    Private ReadOnly txtNotes As New TextBox() With {.Width = 260}
    Private ReadOnly btnSend As New Button() With {.Text = "إرسال الطلب", .Width = 110, .Height = 30}
    Private ReadOnly txtSearch As New TextBox() With {.Width = 220}
    Private ReadOnly txtQty As New TextBox() With {.Width = 70, .RightToLeft = RightToLeft.No}
    Private ReadOnly cmbUnit As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}
    Private ReadOnly btnAdd As New Button() With {.Text = "إضافة", .Width = 80, .Height = 28}
    Private ReadOnly btnRemove As New Button() With {.Text = "حذف السطر", .Width = 90, .Height = 28}
    Private ReadOnly lblHave As New Label() With {.AutoSize = True, .ForeColor = Color.DimGray, .Margin = New Padding(6, 8, 4, 0)}
    Private ReadOnly gridProducts As DataGridView = NewGrid(False)
    Private ReadOnly gridDraft As DataGridView = NewGrid(False)

    ' --- تبويب الطلبات ---
    Private ReadOnly gridRequests As DataGridView = NewGrid(False)
    Private ReadOnly gridLines As DataGridView = NewGrid(True)
    Private ReadOnly cmbWarehouse As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 170}
    Private ReadOnly txtDecisionNote As New TextBox() With {.Width = 200}
    Private ReadOnly btnApprove As New Button() With {.Text = "موافقة وإرسال", .Width = 120, .Height = 30}
    Private ReadOnly btnReject As New Button() With {.Text = "رفض", .Width = 70, .Height = 30}
    Private ReadOnly btnCancel As New Button() With {.Text = "إلغاء طلبي", .Width = 90, .Height = 30}
    Private ReadOnly btnRefresh As New Button() With {.Text = "تحديث", .Width = 70, .Height = 30}
    Private ReadOnly lblStatus As New Label() With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 26,
                                                    .TextAlign = ContentAlignment.MiddleCenter}

End Class
