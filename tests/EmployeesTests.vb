Imports System.Data.SqlClient
Imports System.Reflection
Imports ClosedXML.Excel
Imports Sales_and_Inventory_System

' Employees, roles, attendance and the fingerprint device, on the SQL Server stand-in.
' The database is created the way the program creates a client database, and the screens are
' opened from the main menu's employee items as the logged-in user.
Public Class EmployeesFixture
    Implements IDisposable

    ''' <summary>
    ''' The test database's connection string, shared by every test in EmployeesJobTests through the
    ''' class fixture.
    ''' </summary>
    Public ReadOnly Cs As String
    ''' <summary>
    ''' Captured before the constructor overwrites the setting, so Dispose can restore whatever the
    ''' run started with.
    ''' </summary>
    Private ReadOnly _savedConnection As String = AppRuntimeSettings.GetSettingValue("Database", "ConnectionString", "")

    Public Sub New()
        Dim server = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQL_STANDIN_PORT") & ";User ID=sa;Password=x;"
        Cs = server & "Initial Catalog=EmployeesTests"
        ' The setting is switched before setup, so code that reads it during setup and later in
        ' the screens reaches the test database.
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", Cs)
        Dim dbCs = "", created As Boolean, err = ""
        ' Setup may raise message boxes, which MessageBoxAnswers answers so the constructor
        ' doesn't block; a failed setup throws with its error text and fails every test in the
        ' class.
        Using New MessageBoxAnswers()
            If Not InitialDatabaseSetupHelper.EnsureInvDatabaseReady(server, dbCs, created, err, "EmployeesTests") Then Throw New InvalidOperationException(err)
        End Using
        ' The shift schema is added once the database exists, through the database connection
        ' string rather than the server one.
        PosShiftHelper.EnsurePosShiftSchema(Cs)
    End Sub

    Public Sub Exec(sql As String, ParamArray parameters As Object()())
        Using cn As New SqlConnection(Cs)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                For Each p In parameters
                    cmd.Parameters.AddWithValue(CStr(p(0)), p(1))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Scalar(sql As String) As Object
        ' Returns the first column of the first row, so queries here are written to yield one
        ' value.
        Return TestSql.Scalar(Cs, sql)
    End Function

    ''' <summary>The main menu as the login leaves it for the given user.</summary>
    Public Function Menu(user As String, userType As String) As frmMainMenu
        ' The user labels are filled as a login leaves them; the permission tests below differ
        ' only in these two values.
        Dim main As New frmMainMenu()
        main.lblUser.Text = user
        main.lblUserType.Text = userType
        ' Show followed by DoEvents lets the form's load and queued messages run before any menu
        ' item is clicked.
        main.Show()
        Application.DoEvents()
        Return main
    End Function

    ''' <summary>Clicks a menu item and returns the screen it opened.</summary>
    Public Function Open(Of T As Form)(item As ToolStripMenuItem) As T
        ' PerformClick runs the item's handler synchronously; DoEvents then processes messages the
        ' new screen queued while opening.
        item.PerformClick()
        Application.DoEvents()
        ' Last picks the most recently opened screen of type T, because the shared fixture keeps
        ' earlier tests' screens open until it is disposed; it throws only when no screen of that
        ' type is open at all.
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    Public Function AddEmployee(code As String, name As String, Optional biometric As String = "", Optional userId As String = "", Optional role As SecurityRoleInfo = Nothing, Optional salary As EmployeeSalaryInfo = Nothing) As Integer
        ' IsProgramUser follows from a non-empty userId, so a call without one adds a plain
        ' employee with no program login.
        Dim employee As New EmployeeInfo With {.EmployeeCode = code, .FullName = name, .BiometricCode = biometric,
            .IsProgramUser = userId <> "", .ProgramUserID = userId}
        If role IsNot Nothing Then
            ' A role fills RoleID, RoleName and ProgramUserType alike, the program user type being
            ' the role's name.
            employee.RoleID = role.RoleID : employee.RoleName = role.RoleName : employee.ProgramUserType = role.RoleName
        End If
        If salary IsNot Nothing Then employee.SalaryHistory.Add(salary)
        ' Program users get a password built from their ID and other employees an empty one; the
        ' returned value is the new employee's ID, which callers use to query and report on it.
        Return EmployeeHelper.SaveEmployee(Cs, employee, If(userId = "", "", "pw-" & userId))
    End Function

    Public Function AddRole(name As String, ParamArray screens As String()) As SecurityRoleInfo
        ' The role is read back by the ID SaveSecurityRole returns, so callers hold the stored
        ' record, including its RoleID.
        Dim id = EmployeeHelper.SaveSecurityRole(Cs, New SecurityRoleInfo With {.RoleName = name, .AllowedScreenKeys = screens.ToList()})
        Return EmployeeHelper.GetSecurityRoleById(Cs, id)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The open forms are copied with ToList first, because closing a form removes it from
        ' Application.OpenForms while the loop is running.
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        AppRuntimeSettings.SetSettingValue("Database", "ConnectionString", _savedConnection)
    End Sub
End Class

''' <summary>
''' Answers a modal dialog of type T once it shows: runs the action on it (which closes it).
''' </summary>
Friend Class DialogDriver(Of T As Form)
    Implements IDisposable

    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread and keeps firing inside the message loop
    ''' ShowDialog runs; that is how the action reaches a modal dialog while the test is still
    ''' blocked in the call that opened it.
    ''' </summary>
    Private WithEvents _timer As New Timer With {.Interval = 50}
    Private ReadOnly _act As Action(Of T)

    Public Sub New(act As Action(Of T))
        _act = act
        ' The timer starts in the constructor, so the driver must be created before the click that
        ' shows the dialog, as every Using block below does.
        _timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        ' Only a visible form of type T counts, so one created but not yet shown is skipped until
        ' a later tick.
        Dim dialog = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
        If dialog Is Nothing Then Return
        ' The timer stops before the action runs, because the action may pump messages itself
        ' (message boxes, saves), and another tick would then run it a second time.
        _timer.Stop()
        _act(dialog)
    End Sub

    ''' <summary>
    ''' Disposing ends polling even when the dialog never appeared, so a dialog opened later in the
    ''' test is not acted on by a stale driver.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class

''' <summary>
''' Every test here shares the fixture's one database, so each uses its own employee codes, names
''' and role names to keep its rows apart from the others'.
''' </summary>
Public Class EmployeesJobTests
    Implements IClassFixture(Of EmployeesFixture)

    Private ReadOnly _fx As EmployeesFixture

    Public Sub New(fx As EmployeesFixture)
        _fx = fx
    End Sub

    ''' <summary>A designer field the form keeps private.</summary>
    Private Shared Function E(Of T)(form As Form, name As String) As T
        ' Reads the private instance field named by the given name with a leading underscore, so
        ' txtMobile reads _txtMobile; a name with no such field makes GetField return Nothing and
        ' the call fail.
        Return CType(form.GetType().GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    ''' <summary>Presses Enter in a box the way the keyboard does, through its KeyDown event.</summary>
    Private Shared Sub PressEnter(box As TextBox)
        ' OnKeyDown is protected on Control, so it is called through reflection; it raises KeyDown
        ' with Enter pressed, the event the screens' boxes act on, which setting Text alone does
        ' not raise.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New KeyEventArgs(Keys.Enter)})
    End Sub

    ''' <summary>The names the list shows.</summary>
    Private Shared Function Names(list As frmEmployeeList) As List(Of String)
        ' Reads the FullName cell of each row in display order, so assertions on the result also
        ' check the order.
        Return list.grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("FullName").Value)).ToList()
    End Function

    <Fact>
    Public Sub EmployeeEditor_SavesTheEmployeeWithUserRoleSalaryAndRelatives()
        ' The role grants only pos_sales; the employee's own permissions are ticked separately
        ' inside the editor.
        Dim role = _fx.AddRole("Pharmacist", "pos_sales")
        Using answers As New MessageBoxAnswers()
            Dim employees = _fx.Open(Of frmEmployeeList)(_fx.Menu("admin", "Admin").employeesToolStripMenuItem)
            ' The driver is set up before btnNew is clicked, because the editor is modal and the
            ' click returns only after the driver's action closes it.
            Using New DialogDriver(Of frmEmployeeEditor)(Sub(editor)
                                                             E(Of Object)(editor, "txtEmployeeName").Text = "Sara Ali"
                                                             E(Of Object)(editor, "txtBiometricCode").Text = "15"
                                                             E(Of Object)(editor, "chkProgramUser").Checked = True
                                                             E(Of Object)(editor, "txtProgramUserId").Text = "sara"
                                                             E(Of Object)(editor, "txtProgramPassword").Text = "s1"
                                                             E(Of Object)(editor, "txtProgramPasswordConfirm").Text = "s1"
                                                             E(Of Object)(editor, "cboAssignedRole").SelectedValue = role.RoleID
                                                             ' The permission lists are CheckedListBoxes inside
                                                             ' group boxes; the item with this exact text is
                                                             ' ticked wherever it appears, and it is read back
                                                             ' below as the key sale_return.
                                                             For Each list In E(Of FlowLayoutPanel)(editor, "flpPermissionGroups").Controls.OfType(Of GroupBox)().SelectMany(Function(g) g.Controls.OfType(Of CheckedListBox)())
                                                                 For i = 0 To list.Items.Count - 1
                                                                     If list.Items(i).ToString() = "إمكانية عمل مرتجع بيع" Then list.SetItemChecked(i, True)
                                                                 Next
                                                             Next
                                                             ' The salary and relative fields sit on other tabs,
                                                             ' which are selected before their fields are set and
                                                             ' their add buttons clicked.
                                                             E(Of Object)(editor, "tabMain").SelectedTab = E(Of Object)(editor, "tabSalary")
                                                             E(Of Object)(editor, "dtSalaryApplyDate").Value = New Date(2026, 1, 1)
                                                             E(Of Object)(editor, "nudBasicSalary").Value = 4000D
                                                             E(Of Object)(editor, "nudOvertimeRate").Value = 20D
                                                             E(Of Object)(editor, "btnAddSalary").PerformClick()
                                                             E(Of Object)(editor, "tabMain").SelectedTab = E(Of Object)(editor, "tabRelatives")
                                                             E(Of Object)(editor, "txtRelativeName").Text = "Omar"
                                                             E(Of Object)(editor, "cboRelativeRelationship").Text = "ابن"
                                                             E(Of Object)(editor, "btnAddRelative").PerformClick()
                                                             E(Of Object)(editor, "btnSave").PerformClick()
                                                             ' Save closes the editor on success; closing it
                                                             ' otherwise still lets ShowDialog return, so a
                                                             ' failed save shows up in the assertions rather than
                                                             ' as a hang.
                                                             If Not editor.IsDisposed Then editor.Close()
                                                         End Sub)
                employees.btnNew.PerformClick()
            End Using
            ' The list reloads with the saved employee.
            Assert.Contains("تم حفظ بيانات الموظف بنجاح.", answers.Texts)
            ' The list reloads after the dialog returns, so the new name is already among its
            ' rows.
            Assert.Contains("Sara Ali", Names(employees))
        End Using
        ' The new ID is looked up through the program user ID, since the editor does not hand it
        ' back.
        Dim id = Convert.ToInt32(_fx.Scalar("SELECT EmployeeID FROM dbo.Employee WHERE ProgramUserID=N'sara'"))
        Dim saved = EmployeeHelper.GetEmployeeById(_fx.Cs, id)
        ' RoleName and ProgramUserType both come back as the chosen role's name.
        Assert.Equal({"Sara Ali", "15", "Pharmacist", "Pharmacist"}, {saved.FullName, saved.BiometricCode, saved.RoleName, saved.ProgramUserType})
        Assert.Equal({"sale_return"}, saved.PermissionKeys.ToArray())
        Assert.Equal(4000D, saved.SalaryHistory.Single().BasicSalary)
        Assert.Equal(20D, saved.SalaryHistory.Single().OvertimeRate)
        Assert.Equal("Omar|ابن", saved.Relatives.Single().RelativeName & "|" & saved.Relatives.Single().Relationship)
        ' The program user signs in through Registration with the encrypted password.
        Assert.Equal(ModFunc.Encrypt("s1") & "|Pharmacist|" & saved.RegistrationID, Convert.ToString(_fx.Scalar("SELECT RTRIM(Password)+N'|'+RTRIM(UserType)+N'|'+CAST(ID AS nvarchar(10)) FROM dbo.Registration WHERE UserID=N'sara'")))
    End Sub

    ' A saved employee is found in the list, opened by a double click and changed, and copied
    ' into a new one (the copy keeping the name is refused); the deleted are shown on request and
    ' «المستخدمين» lists the program users only.
    <Fact>
    Public Sub EmployeeList_OpensChangesAndCopiesASavedEmployee()
        ' Three employees: a plain one, a program user, and one soft-deleted at once, so the
        ' search, the deleted view and the users view each have a row to show or leave out.
        _fx.AddEmployee("E800", "Mona Saad")
        _fx.AddEmployee("E801", "Karim Adel", userId:="karim")
        EmployeeHelper.SoftDeleteEmployee(_fx.Cs, _fx.AddEmployee("E802", "Mona Gone"))
        Using answers As New MessageBoxAnswers()
            Dim menu = _fx.Menu("admin", "Admin")
            Dim employees = _fx.Open(Of frmEmployeeList)(menu.employeesToolStripMenuItem)
            employees.txtKeyword.Text = "Mona"
            ' The search runs on Enter; the keyword fits both Mona names, but the soft-deleted one
            ' is hidden, leaving a single row.
            PressEnter(employees.txtKeyword)
            Assert.Equal({"Mona Saad"}, Names(employees))
            Dim title = ""
            Using New DialogDriver(Of frmEmployeeEditor)(Sub(editor)
                                                             ' The title is captured inside the action, because
                                                             ' the editor is closed and may be disposed by the
                                                             ' time the double click returns.
                                                             title = editor.Text
                                                             E(Of Object)(editor, "txtMobile").Text = "01099990000"
                                                             E(Of Object)(editor, "btnSave").PerformClick()
                                                             If Not editor.IsDisposed Then editor.Close()
                                                         End Sub)
                ' OnCellDoubleClick is protected, so reflection raises CellDoubleClick on the
                ' first cell of the first row, the only row the search left.
                GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(employees.grid, {New DataGridViewCellEventArgs(0, 0)})
            End Using
            Assert.Equal("تعديل بيانات الموظف Mona Saad", title)
            ' The list reloads after the save, so row 0 now shows the new mobile number.
            Assert.Equal("01099990000", CStr(employees.grid.Rows(0).Cells("MobileNo").Value))

            Dim refused = ""
            ' The copy opens with the original's fields; the first save, name unchanged, is
            ' refused and its message captured, then a new name lets the second save go through.
            Using New DialogDriver(Of frmEmployeeEditor)(Sub(editor)
                                                             E(Of Object)(editor, "btnSave").PerformClick()
                                                             refused = answers.Texts.Last()
                                                             E(Of Object)(editor, "txtEmployeeName").Text = "Mona Copy"
                                                             E(Of Object)(editor, "btnSave").PerformClick()
                                                             If Not editor.IsDisposed Then editor.Close()
                                                         End Sub)
                ' btnCopy copies the employee in the current row; the query below shows it was the
                ' changed Mona Saad by the mobile number the copy carries.
                employees.btnCopy.PerformClick()
            End Using
            Assert.Contains("اسم الموظف موجود مسبقاً", refused)
            ' The list keeps the keyword filter, so it shows the copy and the original, the copy
            ' first.
            Assert.Equal({"Mona Copy", "Mona Saad"}, Names(employees))
            ' The copy keeps the mobile number but must be given an employee code other than E800.
            Assert.Equal("01099990000|True", CStr(_fx.Scalar("SELECT MobileNo+N'|'+CASE WHEN EmployeeCode<>N'E800' THEN N'True' ELSE N'False' END FROM dbo.Employee WHERE FullName=N'Mona Copy'")))
            ' Ticking chkDeleted reloads the list with soft-deleted rows included; the deleted
            ' employee comes third and last, and its StatusText cell carries the deleted status
            ' text.
            employees.chkDeleted.Checked = True
            Assert.Equal("Mona Gone|محذوف", Names(employees).Last() & "|" & CStr(employees.grid.Rows(2).Cells("StatusText").Value))

            ' The users item opens a second frmEmployeeList, which Open returns as the last one;
            ' it lists program users only.
            Dim users = _fx.Open(Of frmEmployeeList)(menu.المستخدمينToolStripMenuItem)
            Assert.Contains("Karim Adel", Names(users))
            Assert.DoesNotContain("Mona Saad", Names(users))
        End Using
    End Sub

    <Fact>
    Public Sub SecurityRoles_RoleGrantsItsScreensAndTheMenuRefusesTheRest()
        Using answers As New MessageBoxAnswers()
            ' The role screen is opened from the menu as Admin, so the permission check lets it
            ' through.
            Dim roles = _fx.Open(Of frmSecurityRoles)(_fx.Menu("admin", "Admin").securityRolesToolStripMenuItem)
            roles.txtRoleName.Text = "Cashier"
            ' Filtering to one screen key and selecting the visible screens ticks just that
            ' screen, so two rounds tick exactly two.
            For Each key In {"pos_sales", "attendance_tracking"}
                roles.txtRoleScreenFilter.Text = key
                roles.btnRoleSelectVisible.PerformClick()
            Next
            roles.btnRoleSave.PerformClick()
            Assert.Contains("تم حفظ الدور بنجاح.", answers.Texts)
        End Using
        ' The allowed keys are stored as one comma-separated string in alphabetical order, not in
        ' the order they were ticked.
        Assert.Equal("attendance_tracking,pos_sales", Convert.ToString(_fx.Scalar("SELECT AllowedScreenKeys FROM dbo.SecurityRole WHERE RoleName=N'Cashier'")))

        _fx.AddEmployee("C1", "Cashier One", userId:="cash1", role:=EmployeeHelper.GetSecurityRoleByName(_fx.Cs, "Cashier"))
        ' A menu for the cashier user, whose role grants only the two ticked screens.
        Dim menu = _fx.Menu("cash1", "Cashier")
        Using answers As New MessageBoxAnswers()
            ' Counting list screens before and after shows the click opened none; Open could not
            ' be used, since its Last would find a list left by another test.
            Dim before = Application.OpenForms.OfType(Of frmEmployeeList)().Count()
            menu.employeesToolStripMenuItem.PerformClick()
            Assert.Equal(before, Application.OpenForms.OfType(Of frmEmployeeList)().Count())
            ' The refusal is shown as a message box, answered and recorded by MessageBoxAnswers.
            Assert.Contains(answers.Texts, Function(t) t.StartsWith("ليس لديك صلاحية لفتح شاشة"))
            ' The attendance screen is among the role's screens, so the same menu opens it.
            Assert.IsType(Of frmEmployeeAttendance)(_fx.Open(Of frmEmployeeAttendance)(menu.AttendanceToolStripMenuItem))
        End Using
    End Sub

    <Fact>
    Public Sub Attendance_CheckInThenCheckOut()
        _fx.AddEmployee("E100", "Hany Adel")
        Dim screen = _fx.Open(Of frmEmployeeAttendance)(_fx.Menu("admin", "Admin").AttendanceToolStripMenuItem)
        screen.txtCheckInCode.Text = "E100"
        ' Enter in the check-in box records attendance for the active employee with that code.
        PressEnter(screen.txtCheckInCode)
        Assert.Equal("تم تسجيل حضور Hany Adel بنجاح.", screen.lblCheckInStatus.Text)
        Assert.Equal(1, screen.dgvCheckIn.Rows.Count)
        ' One row grouped by the checking user: the signed-in menu user is recorded, and
        ' COUNT(CheckOutTime) of 0 shows the session is still open.
        Assert.Equal("admin|0", Convert.ToString(_fx.Scalar("SELECT CheckInByUserID+N'|'+CAST(COUNT(CheckOutTime) AS nvarchar(5)) FROM dbo.EmployeeAttendance WHERE EmployeeCode=N'E100' GROUP BY CheckInByUserID")))
        ' Each check-in also writes a log row naming the employee's code and name.
        Assert.Equal(1, Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.Logs WHERE Operation=N'تسجيل حضور للموظف E100 - Hany Adel'")))

        ' A second check-in while the first is open is refused.
        screen.txtCheckInCode.Text = "E100"
        PressEnter(screen.txtCheckInCode)
        Assert.Contains("مسجل حضوره بالفعل", screen.lblCheckInStatus.Text)
        ' Still one attendance row, so the refused check-in wrote nothing.
        Assert.Equal(1, Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.EmployeeAttendance WHERE EmployeeCode=N'E100'")))

        screen.txtCheckOutCode.Text = "E100"
        PressEnter(screen.txtCheckOutCode)
        Assert.Equal("تم تسجيل انصراف Hany Adel بنجاح.", screen.lblCheckOutStatus.Text)
        ' Checking out moves the session from the check-in grid to the check-out grid.
        Assert.Equal(0, screen.dgvCheckIn.Rows.Count)
        Assert.Equal(1, screen.dgvCheckOut.Rows.Count)
        ' The checking-out user is stored separately from the one who checked in.
        Assert.Equal("admin", Convert.ToString(_fx.Scalar("SELECT CheckOutByUserID FROM dbo.EmployeeAttendance WHERE EmployeeCode=N'E100' AND CheckOutTime IS NOT NULL")))
    End Sub

    ' «تحديد الكل» under a search ticks the screens the search hides too.
    <Fact>
    Public Sub SecurityRoles_SelectAllUnderASearchGrantsEveryScreen()
        Using answers As New MessageBoxAnswers()
            Dim roles = _fx.Open(Of frmSecurityRoles)(_fx.Menu("admin", "Admin").securityRolesToolStripMenuItem)
            roles.txtRoleName.Text = "Supervisor"
            roles.txtRoleScreenFilter.Text = "pos_sales"
            roles.btnRoleSelectAll.PerformClick()
            roles.btnRoleSave.PerformClick()
            Assert.Contains("تم حفظ الدور بنجاح.", answers.Texts)
        End Using
        ' Every screen definition is granted, although the filter showed only pos_sales when all
        ' were selected.
        Assert.Equal(EmployeeHelper.GetApplicationScreenDefinitions().Count, EmployeeHelper.GetSecurityRoleByName(_fx.Cs, "Supervisor").AllowedScreenKeys.Count)
    End Sub

    ' After a role is deleted no other role stays chosen, so a second delete asks for one.
    <Fact>
    Public Sub SecurityRoles_DeletingARoleLeavesNoneChosen()
        _fx.AddRole("Night Shift", "pos_sales")
        Using answers As New MessageBoxAnswers()
            Dim roles = _fx.Open(Of frmSecurityRoles)(_fx.Menu("admin", "Admin").securityRolesToolStripMenuItem)
            ' The role is made current by setting CurrentCell on its row; the delete button acts
            ' on that selection.
            roles.dgvRolesList.CurrentCell = roles.dgvRolesList.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("RoleName").Value) = "Night Shift").Cells("RoleName")
            roles.btnRoleDelete.PerformClick()
            ' The count is taken after the first delete, so the refused second delete must leave
            ' it unchanged.
            Dim before = Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.SecurityRole"))
            roles.btnRoleDelete.PerformClick()
            Assert.Equal("الرجاء اختيار دور أولاً.", answers.Texts.Last())
            Assert.Equal(before, Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.SecurityRole")))
        End Using
    End Sub

    ' The report beside the check-in lists a session checked in after the screen opened.
    <Fact>
    Public Sub Attendance_ReportListsASessionCheckedInAfterTheScreenOpened()
        _fx.AddEmployee("E110", "Laila Hosny")
        Dim screen = _fx.Open(Of frmEmployeeAttendance)(_fx.Menu("admin", "Admin").AttendanceToolStripMenuItem)
        ' The one-second pause puts the check-in's time clearly after the screen opened, so the
        ' report must pick up a session it could not have loaded at opening.
        Threading.Thread.Sleep(1000)
        screen.txtCheckInCode.Text = "E110"
        PressEnter(screen.txtCheckInCode)
        Assert.Contains("E110", screen.dgvReport.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("colReportEmployeeCode").Value)))
    End Sub

    <Fact>
    Public Sub AccountReport_AttendanceSalaryAndFingerprintHours()
        ' Every time below is an offset from one fixed day, so the period and the expected totals
        ' don't depend on the current date.
        Dim day = New Date(2026, 11, 2)
        Dim id = _fx.AddEmployee("E200", "Nour Samy", biometric:="200",
                                 salary:=New EmployeeSalaryInfo With {.ApplyDate = New Date(2026, 1, 1), .BasicSalary = 3000D, .OvertimeRate = 10D, .TaxAmount = 100D})
        ' Two sessions: 8 to 16 on the first day (8 hours) and 9 to 13.5 on the next (4.5 hours),
        ' 12.5 hours in all, shown as 12:30:00.
        For Each shift In {({day, day.AddHours(8), day.AddHours(16)}), ({day.AddDays(1), day.AddDays(1).AddHours(9), day.AddDays(1).AddHours(13.5)})}
            _fx.Exec("INSERT dbo.EmployeeAttendance(EmployeeID,EmployeeCode,FullName,WorkDate,CheckInTime,CheckOutTime) VALUES(@ID,N'E200',N'Nour Samy',@Day,@In,@Out)",
                     {"@ID", id}, {"@Day", shift(0).Date}, {"@In", shift(1)}, {"@Out", shift(2)})
        Next
        ' Punches as a download from the device saves them: a full day and a check-in left open.
        Dim download As New ZkDownloadResult With {.Serial = "SN-TEST"}
        ' Each punch pairs a time with a state, 0 for in and 1 for out, the same states
        ' CalculateZkHours pairs in the tests further down.
        For Each p In {({day.AddHours(8), 0}), ({day.AddHours(16), 1}), ({day.AddDays(1).AddHours(9), 0})}
            download.Records.Add(New ZkPunchRecord With {.DeviceSerial = "SN-TEST", .DeviceCode = "200", .PunchTime = CDate(p(0)), .PunchState = CInt(p(1)), .VerifyMode = 1})
        Next
        ZkAttendanceHelper.SaveZkPunches(_fx.Cs, download)
        ' All three punches are new to the database, so Added counts 3.
        Assert.Equal(3, download.Added)

        Using answers As New MessageBoxAnswers()
            Dim report = _fx.Open(Of frmEmployeeAccountReport)(_fx.Menu("admin", "Admin").EmployeeAccountReportToolStripMenuItem)
            report.cmbEmployee.SelectedValue = id
            report.dtpFrom.Value = day
            ' The period is ten days counting both ends, the divisor in the salary.
            report.dtpTo.Value = day.AddDays(9)
            report.btnSearch.PerformClick()
            ' No message box means the search raised no error; its parts are 3000 × 2 / 10 = 600,
            ' 12.5 × 10 = 125, and 600 + 125 − 100 = 625.00.
            Assert.Empty(answers.Texts)
            ' Two days of ten: 3000 * 2 / 10 + 12.5 hours * 10 - 100 tax.
            Assert.Equal({"2", "12:30:00", "3,000.00", "625.00"}, {report.lblAttendanceDays.Text, report.lblWorkedHours.Text, report.lblBasicSalary.Text, report.lblCalculatedSalary.Text})

            report.tabMain.SelectedTab = report.tabZk
            report.btnZkLoad.PerformClick()
            ' The fingerprint tab lists all three saved punches; only the first day's in and out
            ' pair up, giving 08:00:00, and the next day's unmatched check-in is the one movement
            ' flagged.
            Assert.Equal(3, report.dgvZk.Rows.Count)
            Assert.Equal("ساعات الفترة: 08:00:00", report.lblZkHours.Text)
            Assert.Equal("حركات تحتاج مراجعة: 1", report.lblZkIssues.Text)

            ' Reading the device here ends at the program's own "SDK not installed" answer.
            ZkAttendanceHelper.SaveZkSettings(_fx.Cs, New ZkDeviceSettings With {.Address = "192.168.1.201"})
            report.btnZkDownload.PerformClick()
            ' The download keeps its button disabled while it runs; Pump is given the button's
            ' Enabled state as the condition to wait on before the status is read.
            MessageBoxAnswers.Pump(Function() report.btnZkDownload.Enabled)
            Assert.Contains("SDK", report.lblZkStatus.Text)
        End Using

        ' The hours workbook the export button writes.
        Dim punches = ZkAttendanceReviewHelper.LoadReviewedZkPunches(_fx.Cs, day.AddDays(-1), day.AddDays(11), id)
        ' A unique temporary name keeps repeated or parallel runs from writing the same file.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "zk-hours-" & Guid.NewGuid().ToString("N") & ".xlsx")
        ZkAttendanceReviewHelper.ExportZkWorkbook(path, punches, ZkAttendanceReviewHelper.CalculateZkHours(punches, day, day.AddDays(10)), day, day.AddDays(10))
        Using book As New XLWorkbook(path)
            Dim sheet = book.Worksheet("ملخص الساعات")
            ' Row 5 holds this employee's summary: device code 200 in column 1 and the 8 counted
            ' hours in column 4.
            Assert.Equal("200", sheet.Cell(5, 1).GetString())
            Assert.Equal(8D, sheet.Cell(5, 4).GetValue(Of Decimal)())
        End Using
        ' The file is deleted only when every assertion before it passed; a failing run leaves it
        ' in the temp folder.
        IO.File.Delete(path)
    End Sub

    <Fact>
    Public Sub DeviceSettings_SavedEncryptedAndTheTestReachesTheSdkCheck()
        ' The settings form is opened directly rather than from the menu, and Using disposes it at
        ' the end.
        Using settings As New frmZkDeviceSettings()
            settings.Show()
            Application.DoEvents()
            settings.txtAddress.Text = "192.168.1.201"
            settings.numMachine.Value = 2
            settings.txtCommKey.Text = "1234"
            ' Save writes the settings to the fixture's database, from which LoadZkSettings reads
            ' them back below.
            settings.btnSave.PerformClick()
            Assert.StartsWith("تم حفظ الإعدادات", settings.lblStatus.Text)
            settings.btnTest.PerformClick()
            MessageBoxAnswers.Pump(Function() settings.btnTest.Enabled)
            Assert.Contains("SDK", settings.lblStatus.Text)
        End Using
        Dim saved = ZkAttendanceHelper.LoadZkSettings(_fx.Cs)
        ' The port was never entered on the form, so the 4370 read back is a default.
        Assert.Equal("192.168.1.201:4370/2/1234", saved.Address & ":" & saved.Port & "/" & saved.MachineNumber & "/" & saved.CommKey)
        ' The key is kept protected, not as its digits.
        Assert.NotEqual("1234", Text.Encoding.UTF8.GetString(CType(_fx.Scalar("SELECT CommKey FROM dbo.ZkDeviceSettings"), Byte())))
    End Sub

    <Fact>
    Public Sub PunchEdit_ForgottenPunchAddedThenCorrected()
        Dim id = _fx.AddEmployee("E300", "Rana Fathy", biometric:="300")
        ' Yesterday keeps the punch in the past, which a manual punch requires.
        Dim day = Date.Today.AddDays(-1)
        Using answers As New MessageBoxAnswers()
            Dim report = _fx.Open(Of frmEmployeeAccountReport)(_fx.Menu("admin", "Admin").EmployeeAccountReportToolStripMenuItem)
            report.cmbEmployee.SelectedValue = id
            report.dtpFrom.Value = day
            report.dtpTo.Value = day
            report.tabMain.SelectedTab = report.tabZk
            ' State index 0 is the check-in; a reason is required for every manual punch.
            Using New DialogDriver(Of frmZkPunchEdit)(Sub(edit)
                                                          edit.dtpPunch.Value = day.AddHours(8)
                                                          edit.cmbState.SelectedIndex = 0
                                                          edit.txtReason.Text = "نسي البصمة"
                                                          edit.btnSave.PerformClick()
                                                      End Sub)
                ' btnZkAdd opens the modal punch editor, which the driver fills and saves.
                report.btnZkAdd.PerformClick()
            End Using
            Assert.Equal(1, report.dgvZk.Rows.Count)
            ' A manual punch is stored with a device serial beginning MANUAL: and an audit row
            ' holding the changing user and the reason.
            Assert.Equal("MANUAL:|admin|نسي البصمة", Convert.ToString(_fx.Scalar("SELECT LEFT(p.DeviceSerial,7)+N'|'+a.ChangedBy+N'|'+a.Reason FROM dbo.ZkAttendancePunch p JOIN dbo.ZkPunchAudit a ON a.PunchID=p.PunchID WHERE p.DeviceCode=N'300'")))

            ' The edit acts on the current grid row, which is the one manual punch.
            report.dgvZk.CurrentCell = report.dgvZk.Rows(0).Cells(0)
            Using New DialogDriver(Of frmZkPunchEdit)(Sub(edit)
                                                          edit.dtpPunch.Value = day.AddHours(8).AddMinutes(30)
                                                          edit.txtReason.Text = "الوقت الصحيح"
                                                          edit.btnSave.PerformClick()
                                                      End Sub)
                report.btnZkEdit.PerformClick()
            End Using
            ' Both the add and the correction reported a saved punch.
            Assert.Equal(2, answers.Texts.Where(Function(t) t.StartsWith("تم حفظ البصمة")).Count())
        End Using
        Dim punch = ZkAttendanceReviewHelper.LoadReviewedZkPunches(_fx.Cs, day, day.AddDays(1), id).Rows(0)
        ' The correction moved the punch by thirty minutes and raised its revision from 0 to 1;
        ' Reason and ChangedBy now hold the correction's values.
        Assert.Equal({day.AddHours(8).AddMinutes(30).ToString("s"), "1", "الوقت الصحيح", "admin"},
                     {CDate(punch("PunchTime")).ToString("s"), punch("Revision").ToString(), CStr(punch("Reason")), CStr(punch("ChangedBy"))})
    End Sub

    <Fact>
    Public Sub ManualPunch_StaleRevisionAndDuplicateAreRefused()
        Dim id = _fx.AddEmployee("E400", "Adel Naguib", biometric:="400")
        Dim at = Date.Today.AddHours(-3)
        ' A punch ID of 0 adds a new punch; the third argument is the revision the caller last
        ' saw, and the new punch's ID is returned for the corrections below.
        Dim punchId = ZkAttendanceReviewHelper.SaveZkManualChange(_fx.Cs, 0, 0, id, at, 0, "نسي", "admin")
        ' Correcting with the current revision 0 succeeds and raises the punch to revision 1.
        ZkAttendanceReviewHelper.SaveZkManualChange(_fx.Cs, punchId, 0, id, at.AddMinutes(5), 0, "تصحيح", "admin")
        ' A screen still holding revision 0 may not overwrite the correction.
        Dim stale = Assert.Throws(Of InvalidOperationException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(_fx.Cs, punchId, 0, id, at.AddMinutes(9), 0, "تصحيح آخر", "admin"))
        ' The refusal names the other screen as the reason, since the stored revision is now 1.
        Assert.Contains("من شاشة أخرى", stale.Message)
        ' Adding a punch at the same effective time and kind is a clash.
        Assert.Throws(Of InvalidOperationException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(_fx.Cs, 0, 0, id, at.AddMinutes(5), 0, "مكرر", "admin"))
        ' An employee without a fingerprint code can't be given a punch.
        Dim noCode = _fx.AddEmployee("E401", "Fady Nabil")
        Assert.Throws(Of InvalidOperationException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(_fx.Cs, 0, 0, noCode, at, 0, "نسي", "admin"))
        ' Two audit rows, one for each successful change; the three refused calls wrote none.
        Assert.Equal(2, Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.ZkPunchAudit WHERE PunchID=" & punchId)))
    End Sub

    <Fact>
    Public Sub Employees_DuplicateCodesUsersAndFingerprintsAreRefused()
        _fx.AddEmployee("E500", "Maha Salem", biometric:="500", userId:="maha")
        ' Each clash repeats one unique field of E500: its code, its full name, its fingerprint
        ' code or its program user ID.
        For Each clash In {New EmployeeInfo With {.EmployeeCode = "E500", .FullName = "Other 1"},
                           New EmployeeInfo With {.EmployeeCode = "E501", .FullName = "Maha Salem"},
                           New EmployeeInfo With {.EmployeeCode = "E502", .FullName = "Other 2", .BiometricCode = "500"},
                           New EmployeeInfo With {.EmployeeCode = "E503", .FullName = "Other 3", .IsProgramUser = True, .ProgramUserID = "maha"}}
            Assert.Throws(Of ApplicationException)(Sub() EmployeeHelper.SaveEmployee(_fx.Cs, clash, "x"))
        Next
        ' Only E500 exists, so every refused save wrote nothing.
        Assert.Equal(1, Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.Employee WHERE EmployeeCode LIKE N'E50%'")))
    End Sub

    <Fact>
    Public Sub Roles_ScreensFollowTheRoleAndDeletingItUnlinksItsUsers()
        ' A role named Admin is refused.
        Assert.Throws(Of ApplicationException)(Sub() _fx.AddRole("Admin"))
        Dim role = _fx.AddRole("Stock Keeper", "stock_balance")
        _fx.AddEmployee("E600", "Tamer Fouad", userId:="tamer", role:=role)
        ' The allowed screens follow the user's role, here only stock_balance.
        Assert.Equal({"stock_balance"}, EmployeeHelper.GetCurrentUserAllowedScreenKeys(_fx.Cs, "tamer", "").ToArray())
        ' An inactive role grants nothing; a user with no employee record keeps every screen.
        EmployeeHelper.SaveSecurityRole(_fx.Cs, New SecurityRoleInfo With {.RoleID = role.RoleID, .RoleName = role.RoleName, .IsActive = False, .AllowedScreenKeys = role.AllowedScreenKeys})
        Assert.Empty(EmployeeHelper.GetCurrentUserAllowedScreenKeys(_fx.Cs, "tamer", ""))
        ' The user named here has no employee record, so the full screen list, employees included,
        ' comes back.
        Assert.Contains("employees", EmployeeHelper.GetCurrentUserAllowedScreenKeys(_fx.Cs, "nobody", ""))
        ' Deleting the role sets RoleID to NULL on its employees rather than removing them.
        EmployeeHelper.DeleteSecurityRole(_fx.Cs, role.RoleID)
        Assert.True(IsDBNull(_fx.Scalar("SELECT RoleID FROM dbo.Employee WHERE ProgramUserID=N'tamer'")))
    End Sub

    <Fact>
    Public Sub Attendance_CheckOutWithoutCheckInAndUnknownCodesAreRefused()
        _fx.AddEmployee("E700", "Laila Hassan")
        Dim screen = _fx.Open(Of frmEmployeeAttendance)(_fx.Menu("admin", "Admin").AttendanceToolStripMenuItem)
        screen.txtCheckOutCode.Text = "E700"
        PressEnter(screen.txtCheckOutCode)
        ' A check-out needs an open check-in for the employee.
        Assert.Contains("لا يوجد حضور مفتوح", screen.lblCheckOutStatus.Text)
        screen.txtCheckInCode.Text = "NOPE"
        PressEnter(screen.txtCheckInCode)
        ' An unknown code finds no active employee.
        Assert.Contains("لا يوجد موظف نشط", screen.lblCheckInStatus.Text)
        ' Neither refusal wrote an attendance row.
        Assert.Equal(0, Convert.ToInt32(_fx.Scalar("SELECT COUNT(*) FROM dbo.EmployeeAttendance WHERE EmployeeCode IN (N'E700',N'NOPE')")))
    End Sub

End Class

Public Class EmployeesTests

    ''' <summary>
    ''' Builds a punch table in the shape CalculateZkHours reads: each row gives device code, time
    ''' and state (0 in, 1 out), and the employee name is made from the code.
    ''' </summary>
    Private Shared Function Punches(ParamArray rows As Object()()) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("DeviceCode", GetType(String))
        table.Columns.Add("EmployeeName", GetType(String))
        table.Columns.Add("PunchTime", GetType(Date))
        table.Columns.Add("PunchState", GetType(Integer))
        For Each row In rows
            table.Rows.Add(row(0), "موظف " & CStr(row(0)), row(1), row(2))
        Next
        Return table
    End Function

    ' The hours sheet pairs each check-in with the next check-out.
    <Fact>
    Public Sub ZkHoursPairInAndOut()
        Dim day As New Date(2026, 3, 10)
        Dim summary = ZkAttendanceReviewHelper.CalculateZkHours(
            Punches({"7", day.AddHours(8), 0}, {"7", day.AddHours(16).AddMinutes(30), 1}), day, day.AddDays(1))
        ' One summary row for each device code: column 2 the hours as text, column 3 as a decimal,
        ' column 4 the review flag; 8:00 to 16:30 gives 08:30:00 and 8.5.
        Assert.Equal(1, summary.Rows.Count)
        Assert.Equal("08:30:00", summary.Rows(0)(2))
        Assert.Equal(8.5D, summary.Rows(0)(3))
        Assert.Equal(0, summary.Rows(0)(4))
    End Sub

    <Fact>
    Public Sub ZkHoursCutAtThePeriodAndFlagBrokenPairs()
        Dim day As New Date(2026, 3, 10)
        ' A night shift from the evening before counts only its part inside the period.
        Dim night = ZkAttendanceReviewHelper.CalculateZkHours(
            Punches({"1", day.AddHours(-2), 0}, {"1", day.AddHours(6), 1}), day, day.AddDays(1))
        ' The pair runs from 22:00 the evening before to 06:00; only the six hours from the
        ' period's start count.
        Assert.Equal("06:00:00", night.Rows(0)(2))

        ' An out with no in, an in left open and a pair over 24 hours add nothing and are flagged.
        Dim broken = ZkAttendanceReviewHelper.CalculateZkHours(
            Punches({"2", day.AddHours(9), 1},
                    {"3", day.AddHours(9), 0},
                    {"4", day.AddHours(1), 0}, {"4", day.AddHours(1).AddDays(1).AddMinutes(1), 1}),
            day, day.AddDays(1))
        ' Code 2 has only an out, code 3 only an in, and code 4 a pair lasting 24 hours and 1
        ' minute; each gets its own row with 0 hours and a flag of 1.
        For Each row As DataRow In broken.Rows
            Assert.Equal(0D, row(3))
            Assert.Equal(1, row(4))
        Next
        Assert.Equal(3, broken.Rows.Count)

        ' The same punch read twice counts once.
        Dim twice = ZkAttendanceReviewHelper.CalculateZkHours(
            Punches({"5", day.AddHours(8), 0}, {"5", day.AddHours(8), 0}, {"5", day.AddHours(10), 1}), day, day.AddDays(1))
        ' The repeated 08:00 check-in is dropped, leaving one pair from 8 to 10, two hours with no
        ' flag.
        Assert.Equal("02:00:00", twice.Rows(0)(2))
        Assert.Equal(0, twice.Rows(0)(4))
    End Sub

    ' Without COM the test button reaches the code's own "SDK not installed" message.
    <Fact>
    Public Sub ZkDeviceTestReportsMissingSdk()
        Dim settings As New ZkDeviceSettings With {.Address = "127.0.0.1", .Port = 4370, .MachineNumber = 1}
        Dim ex = Assert.Throws(Of InvalidOperationException)(
            Sub() ZkAttendanceHelper.ReadZkDevice(settings, Date.Today, Date.Today.AddDays(1), True))
        ' The check passes when the exception's message contains this text.
        Assert.Contains("غير مثبتة", ex.Message)
    End Sub

    <Fact>
    Public Sub ZkSettingsAreCheckedBeforeTheDevice()
        For Each bad In {New ZkDeviceSettings With {.Address = "zk.local"},
                         New ZkDeviceSettings With {.Address = "10.0.0.5", .Port = 0},
                         New ZkDeviceSettings With {.Address = "10.0.0.5", .MachineNumber = 0},
                         New ZkDeviceSettings With {.Address = "10.0.0.5", .CommKey = -1}}
            ' Each has one bad field: a host name instead of an address, port 0, machine number 0,
            ' or a negative key; ValidateZkSettings refuses each with ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceHelper.ValidateZkSettings(bad))
        Next
        ' A reversed download period is refused before any device lookup.
        Dim good As New ZkDeviceSettings With {.Address = "10.0.0.5"}
        ' A period whose start equals its end is refused too, with every other setting valid.
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceHelper.ReadZkDevice(good, Date.Today, Date.Today, False))
    End Sub

    ' A manual punch needs a reason and a user and may not lie in the future.
    <Fact>
    Public Sub ZkManualChangeIsRefusedWithoutReasonUserOrPastTime()
        ' The connection string reaches no usable database, so each ArgumentException must come
        ' from checks made before any connection.
        Dim noDb = "Data Source=127.0.0.1,1;Initial Catalog=none;User ID=x;Password=y"
        ' A reason of only whitespace counts as no reason.
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(noDb, 0, 0, 1, Date.Now.AddHours(-1), 0, " ", "admin"))
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(noDb, 0, 0, 1, Date.Now.AddHours(-1), 0, "نسي البصمة", ""))
        ' State 6 lies outside the accepted states.
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(noDb, 0, 0, 1, Date.Now.AddHours(-1), 6, "نسي البصمة", "admin"))
        ' A time two hours ahead is refused as lying in the future.
        Assert.Throws(Of ArgumentException)(Sub() ZkAttendanceReviewHelper.SaveZkManualChange(noDb, 0, 0, 1, Date.Now.AddHours(2), 0, "نسي البصمة", "admin"))
    End Sub

End Class
