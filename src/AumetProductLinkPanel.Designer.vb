Partial Public Class AumetProductLinkPanel
    Inherits System.Windows.Forms.UserControl

    Private ReadOnly cboScope As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 190}
    Private ReadOnly cboState As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 130}
    Private ReadOnly txtSearch As New TextBox() With {.Width = 170}
    Private ReadOnly chkOnline As New CheckBox() With {.Text = "دوّر أونلاين للي مش في الكتالوج", .AutoSize = True, .Margin = New Padding(8, 7, 4, 0)}
    Private ReadOnly grid As New DataGridView()
    Private ReadOnly progress As New ProgressBar() With {.Dock = DockStyle.Fill, .Margin = New Padding(4, 3, 4, 3)}
    Private ReadOnly lblProgress As New Label() With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleRight, .AutoEllipsis = True}
    Private ReadOnly lblSummary As New Label() With {.AutoSize = True, .Margin = New Padding(8, 7, 4, 0), .Font = New Font("Tahoma", 8.5!, FontStyle.Bold), .ForeColor = Color.DarkSlateGray}
    Private ReadOnly lblCatalog As New Label() With {.AutoSize = True, .Margin = New Padding(8, 7, 4, 0), .ForeColor = Color.DimGray}
    Private ReadOnly btnCatalog As Button
    Private ReadOnly btnRun As Button
    Private ReadOnly btnStop As Button

End Class
