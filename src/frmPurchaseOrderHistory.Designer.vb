Partial Class frmPurchaseOrderHistory
    Inherits System.Windows.Forms.Form

    Private ReadOnly dateFrom As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 110, .Value = Date.Today.AddMonths(-1)}
    Private ReadOnly dateTo As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 110}
    Private ReadOnly source As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 135}
    Private ReadOnly arrival As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 140}
    Private ReadOnly search As New TextBox() With {.Width = 170}

    Private ReadOnly grid As New DataGridView()
    Private ReadOnly details As New DataGridView() With {
        .ReadOnly = True,
        .Dock = DockStyle.Fill,
        .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .BackgroundColor = Color.White,
        .RowHeadersVisible = False
    }
    Private ReadOnly toolDetails As New DataGridView()
    Private ReadOnly toolActions As New FlowLayoutPanel() With {
        .Dock = DockStyle.Top,
        .Height = 36,
        .FlowDirection = FlowDirection.LeftToRight,
        .WrapContents = False,
        .Padding = New Padding(2, 2, 2, 0)
    }
    Private ReadOnly detailBox As New GroupBox() With {
        .Text = "تفاصيل الطلب والأصناف والكميات",
        .Dock = DockStyle.Fill,
        .Padding = New Padding(6, 18, 6, 6)
    }
    Private ReadOnly summary As New Label() With {
        .Dock = DockStyle.Fill,
        .TextAlign = ContentAlignment.MiddleCenter,
        .ForeColor = Color.DarkSlateGray,
        .Font = New Font("Tahoma", 9, FontStyle.Bold)
    }

    Private ReadOnly split As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}

End Class
