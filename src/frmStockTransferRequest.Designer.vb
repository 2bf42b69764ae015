Partial Class frmStockTransferRequest

    ' ===== بناء الشاشة =====
    Private ReadOnly tabs As New TabControl With {.Dock = DockStyle.Fill, .RightToLeftLayout = True}
    Private ReadOnly tabNew As New TabPage("طلب جديد")
    Private ReadOnly tabList As New TabPage("الطلبات")

    ' ===== تاب (طلب جديد) =====
    Private ReadOnly cmbRequester As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 190}
    Private ReadOnly cmbSupplier As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 210}
    Private ReadOnly txtNotes As New TextBox With {.Width = 320}
    Private ReadOnly btnNew As New Button With {.Text = "جديد", .Width = 80, .Height = 32}
    Private ReadOnly btnRetrieve As New Button With {.Text = "استرجاع الأصناف", .Width = 140, .Height = 32, .BackColor = Color.FromArgb(225, 240, 255)}
    Private ReadOnly txtAdd As New TextBox With {.Width = 200}
    Private ReadOnly btnRemove As New Button With {.Text = "حذف صنف", .Width = 90, .Height = 32}
    Private ReadOnly btnSave As New Button With {.Text = "حفظ الطلب", .Width = 120, .Height = 32, .BackColor = Color.Gold, .FlatStyle = FlatStyle.Flat}
    Private ReadOnly gridLines As DataGridView = StockVoucherCommon.NewVoucherGrid(True)
    Private ReadOnly lblTotals As New Label With {.Dock = DockStyle.Bottom, .Height = 30, .TextAlign = ContentAlignment.MiddleRight, .Padding = New Padding(10, 0, 10, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold), .BackColor = Color.FromArgb(220, 235, 250)}

    ' ===== تاب (الطلبات) =====
    Private ReadOnly gridRequests As DataGridView = StockVoucherCommon.NewVoucherGrid(False)
    Private ReadOnly gridRequestLines As DataGridView = StockVoucherCommon.NewVoucherGrid(True) ' القراءة فقط + عمود "الموافق" قابل للتعديل
    Private ReadOnly cmbSupplyFrom As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 180}
    Private ReadOnly txtDecision As New TextBox With {.Width = 240}
    Private ReadOnly btnApprove As New Button With {.Text = "موافقة وصرف", .Width = 120, .Height = 32, .BackColor = Color.FromArgb(200, 235, 200)}
    Private ReadOnly btnReject As New Button With {.Text = "رفض", .Width = 80, .Height = 32}
    Private ReadOnly btnCancel As New Button With {.Text = "إلغاء الطلب", .Width = 100, .Height = 32}
    Private ReadOnly btnRefresh As New Button With {.Text = "تحديث", .Width = 80, .Height = 32}

    Private ReadOnly lblStatus As New Label With {.Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleCenter}

End Class
