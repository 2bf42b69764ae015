Partial Class AumetMatchPicker
    Inherits Form

    Private ReadOnly grid As New DataGridView()
    Private ReadOnly searchBox As New TextBox With {.Width = 260}
    Private ReadOnly info As New Label With {.AutoSize = True, .ForeColor = Color.DimGray, .Margin = New Padding(6, 8, 6, 0)}

End Class
