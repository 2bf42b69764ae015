' The employees menu: the employee and user lists (each opening the employee editor), security
' roles, attendance and the employee account report (with the fingerprint tab), each behind its
' catalogue key.
Partial Class frmMainMenu

    ''' <summary>
    ''' Returns before any form is built when HasScreenPermission rejects the employees key. The
    ''' logged-in id given to the list is lblUser's text with its outer spaces trimmed, as in every
    ''' handler of this menu.
    ''' </summary>
    Private Sub employeesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles employeesToolStripMenuItem.Click
        If Not HasScreenPermission("employees", employeesToolStripMenuItem.Text) Then Return
        ShowScreen(New frmEmployeeList() With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

    Private Sub المستخدمينToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles المستخدمينToolStripMenuItem.Click
        If Not HasScreenPermission("users", المستخدمينToolStripMenuItem.Text) Then Return
        ' Opens the same list form as the employees item, but constructs it with True and checks
        ' it against the separate users key, so access to one list does not grant the other.
        ShowScreen(New frmEmployeeList(True) With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

    Private Sub securityRolesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles securityRolesToolStripMenuItem.Click
        If Not HasScreenPermission("security_roles", securityRolesToolStripMenuItem.Text) Then Return
        ShowScreen(New frmSecurityRoles() With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

    Private Sub AttendanceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AttendanceToolStripMenuItem.Click
        If Not HasScreenPermission("attendance_tracking", AttendanceToolStripMenuItem.Text) Then Return
        ' Attendance is the only screen in this menu that also receives the user type, trimmed
        ' from lblUserType like the id.
        ShowScreen(New frmEmployeeAttendance() With {.CurrentUserId = lblUser.Text.Trim(), .CurrentUserType = lblUserType.Text.Trim()})
    End Sub

    Private Sub EmployeeAccountReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EmployeeAccountReportToolStripMenuItem.Click
        If Not HasScreenPermission("employee_account_report", EmployeeAccountReportToolStripMenuItem.Text) Then Return
        ShowScreen(New frmEmployeeAccountReport() With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

End Class
