''' <summary>
''' Shows a caption and a DataTable in a read-only, right-to-left grid dialog, with a summary line
''' of row count and total value. The constructor stores the inputs and builds the controls. The
''' Load handler then binds the table, formats the generated columns, and fills the summary, in that
''' order, because ConfigureGrid needs the columns that binding creates.
''' </summary>
Public Class frmPosShiftMovementDetails
    Inherits Form

    Private ReadOnly _titleText As String
    Private ReadOnly _detailsTable As DataTable

    Private headerLabel As Label
    Private dgvDetails As DataGridView
    Private lblSummary As Label
    Private btnClose As Button

    Public Sub New(titleText As String, detailsTable As DataTable)
        ' A Nothing title falls back to the default caption, so Trim always runs on a non-null
        ' string.
        _titleText = If(titleText, "تفاصيل الحركة").Trim()
        ' A Nothing table becomes an empty table, so binding and summing never dereference
        ' Nothing, and the summary then shows a count of 0 and a total of 0.00.
        _detailsTable = If(detailsTable, New DataTable())
        InitializeUi()
    End Sub

    Private Sub InitializeUi()
        ' Pairs with ResumeLayout at the end, so the property and control setup below doesn't
        ' trigger layout passes one by one.
        SuspendLayout()
        AutoScaleDimensions = New SizeF(10.0!, 19.0!)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.Gainsboro
        ClientSize = New Size(980, 560)
        Font = New Font("Tahoma", 9.75!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        RightToLeft = RightToLeft.Yes
        ' Together with RightToLeft this mirrors child placement, so the fixed X locations below
        ' are measured from the right edge.
        RightToLeftLayout = True
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent

        headerLabel = New Label With {
            .BackColor = Color.DarkSlateGray,
            .ForeColor = Color.White,
            .Font = New Font("Tahoma", 15.0!, FontStyle.Bold),
            .Location = New Point(16, 16),
            .Size = New Size(948, 56),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        dgvDetails = New DataGridView With {
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .Anchor = CType(((AnchorStyles.Top Or AnchorStyles.Bottom) Or AnchorStyles.Left) Or AnchorStyles.Right, AnchorStyles),
            .BackgroundColor = Color.White,
            .BorderStyle = BorderStyle.Fixed3D,
            .Location = New Point(16, 82),
            .MultiSelect = False,
            .ReadOnly = True,
            .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .Size = New Size(948, 404)
        }

        lblSummary = New Label With {
            .Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Left) Or AnchorStyles.Right, AnchorStyles),
            .ForeColor = Color.RoyalBlue,
            .Location = New Point(16, 493),
            .Size = New Size(948, 28),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        btnClose = New Button With {
            .Anchor = AnchorStyles.Bottom,
            .Location = New Point(428, 523),
            .Size = New Size(124, 30),
            .Text = "إغلاق"
        }
        Controls.Add(btnClose)
        Controls.Add(lblSummary)
        Controls.Add(dgvDetails)
        Controls.Add(headerLabel)

        AddHandler Load, AddressOf frmPosShiftMovementDetails_Load
        AddHandler btnClose.Click, Sub(sender, e) Close()
        ResumeLayout(False)
    End Sub

    Private Sub frmPosShiftMovementDetails_Load(sender As Object, e As EventArgs)
        Text = _titleText
        headerLabel.Text = _titleText
        ' Binding auto-generates one grid column per DataTable column, and ConfigureGrid runs
        ' after this line because it relies on those columns.
        dgvDetails.DataSource = _detailsTable
        ConfigureGrid()
        UpdateSummary()
    End Sub

    Private Sub ConfigureGrid()
        ' Turning off grid-wide auto-sizing lets the fixed widths below apply, while individual
        ' columns can still opt into Fill.
        dgvDetails.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        For Each column As DataGridViewColumn In dgvDetails.Columns
            ' ValueType comes from the DataTable column type, so formatting is chosen by data type
            ' first and by column name only for other types.
            If column.ValueType Is GetType(Date) Then
                ' Date columns use a 12-hour clock with an AM/PM designator.
                column.DefaultCellStyle.Format = "dd/MM/yyyy hh:mm:ss tt"
                column.Width = 165
                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ElseIf column.ValueType Is GetType(Decimal) OrElse column.ValueType Is GetType(Double) OrElse column.ValueType Is GetType(Integer) Then
                ' The column named م shows whole numbers, for example 12 as "12". Other numeric
                ' columns show two decimals, for example 1234.5 as "1,234.50", with separators
                ' depending on the current culture.
                If column.Name = "م" Then
                    column.Width = 85
                    column.DefaultCellStyle.Format = "N0"
                Else
                    column.Width = 115
                    column.DefaultCellStyle.Format = "N2"
                End If
                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Else
                ' Non-numeric, non-date columns are sized by name. The Fill columns share whatever
                ' width the fixed-width columns leave.
                Select Case column.Name
                    Case "البيان", "الملاحظات", "العميل", "المورد", "الاسم", "من", "إلى", "السبب"
                        column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    Case "رقم الفاتورة", "رقم المرتجع", "رقم السند", "رقم الإشعار", "رقم فاتورة الشراء"
                        column.Width = 150
                    Case "طريقة السداد", "المستخدم"
                        column.Width = 120
                    Case Else
                        column.Width = 130
                End Select
            End If
            ' Sorting is disabled for every column, whatever its type.
            column.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub

    Private Sub UpdateSummary()
        Dim totalValue As Decimal = 0D
        ' When there is no column named القيمة, the total stays 0.
        If _detailsTable.Columns.Contains("القيمة") Then
            For Each row As DataRow In _detailsTable.Rows
                ' Null values are skipped but still counted in the row total. A non-numeric value
                ' would make Convert.ToDecimal throw.
                If row Is Nothing OrElse row("القيمة") Is DBNull.Value Then
                    Continue For
                End If
                totalValue += Convert.ToDecimal(row("القيمة"))
            Next
        End If
        ' For example, two rows with values 10.5 and 2.25 show a count of 2 and a total of 12.75.
        lblSummary.Text = $"عدد السجلات = {_detailsTable.Rows.Count}  ,  إجمالي القيمة = {totalValue:0.00}"
    End Sub
End Class
