''' <summary>
''' The employees, or from «المستخدمين» the program users only, found by code, name or user name.
''' A new, an existing (double click) or a copied employee opens in the employee editor, and the
''' list reloads when the editor saves.
''' </summary>
Partial Public Class frmEmployeeList

    Public Property CurrentUserId As String

    Sub New(Optional programUsersOnly As Boolean = False)
        Me.Text = If(programUsersOnly, "المستخدمين", "الموظفين")
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New System.Drawing.Font("Tahoma", 10)
        Me.ClientSize = New System.Drawing.Size(1000, 560)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        chkProgramUsers.Checked = programUsersOnly

        Dim top As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 42, .Padding = New Padding(6), .WrapContents = False}
        top.Controls.AddRange({New Label With {.Text = "بحث", .AutoSize = True, .Margin = New Padding(4, 8, 4, 0)}, txtKeyword, chkDeleted, chkProgramUsers, btnRefresh, btnNew, btnCopy})
        Me.Controls.Add(grid)
        Me.Controls.Add(top)
        ' Docking is laid out from the back of the z-order, so the grid fills what the top panel leaves.
        grid.BringToFront()

        AddHandler txtKeyword.KeyDown, Sub(s As Object, e As KeyEventArgs) If e.KeyCode = Keys.Enter Then LoadEmployees()
        AddHandler chkDeleted.CheckedChanged, Sub() LoadEmployees()
        AddHandler chkProgramUsers.CheckedChanged, Sub() LoadEmployees()
        AddHandler btnRefresh.Click, Sub() LoadEmployees()
        AddHandler btnNew.Click, Sub() OpenEditor(0, False)
        AddHandler btnCopy.Click, Sub() If grid.CurrentRow IsNot Nothing Then OpenEditor(CInt(grid.CurrentRow.Cells("EmployeeID").Value), True)
        AddHandler grid.CellDoubleClick, Sub(s As Object, e As DataGridViewCellEventArgs) If e.RowIndex >= 0 Then OpenEditor(CInt(grid.Rows(e.RowIndex).Cells("EmployeeID").Value), False)
        AddHandler Me.Load, Sub() LoadEmployees()
    End Sub

    Private Sub LoadEmployees()
        grid.DataSource = EmployeeHelper.GetEmployeeListTable(cs, txtKeyword.Text, chkDeleted.Checked, chkProgramUsers.Checked)
        grid.Columns("EmployeeID").Visible = False
        For Each header In {({"EmployeeCode", "الكود"}), ({"FullName", "الاسم"}), ({"ProgramUserStatus", "النوع"}), ({"RoleName", "الدور"}), ({"JobTitle", "الوظيفة"}),
                            ({"MobileNo", "الموبايل"}), ({"ProgramUserID", "اسم المستخدم"}), ({"HireDate", "تاريخ التعيين"}), ({"ShiftName", "الوردية"}), ({"StatusText", "الحالة"})}
            grid.Columns(header(0)).HeaderText = header(1)
        Next
    End Sub

    Private Sub OpenEditor(employeeId As Integer, copyMode As Boolean)
        Using editor As New frmEmployeeEditor(employeeId, copyMode) With {.CurrentUserId = CurrentUserId}
            If editor.ShowDialog(Me) = DialogResult.OK Then LoadEmployees()
        End Using
    End Sub
End Class
