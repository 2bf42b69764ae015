' Builds, in code, a right-to-left dialog for setting up branches that run on other SQL Server
' instances. It lists existing external branches in a grid, creates a new branch package from head
' office, rebuilds the package for a selected branch, and edits a branch's server address. Each
' long database call runs on a worker thread through BranchDatabaseProvisionHelper, and the code
' resumes on the UI thread to update controls. The create and renew actions share lblProgress and
' the wait cursor, and disable each other's buttons while running. After any change that succeeds,
' the grid is reloaded.
Partial Public Class frmBranchSetup

    Public Sub New()
        Me.Text = "الفروع على سيرفرات تانية"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ClientSize = New System.Drawing.Size(700, 600)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.MinimizeBox = False

        ' The first column has a fixed width of 230 pixels for captions, and the second takes the
        ' remaining width for the inputs.
        Dim table As New System.Windows.Forms.TableLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 290, .ColumnCount = 2, .Padding = New System.Windows.Forms.Padding(10)}
        table.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 230))
        table.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100))

        AddRow(table, "اسم الفرع:", txtName)
        AddRow(table, "عنوان سيرفر الفرع (من الإدارة):", txtBranchServer)
        AddRow(table, "عنوان سيرفر الإدارة (من الفرع):", txtHqServer)
        ' The folder text box and the browse button share one cell, so that AddRow can treat them
        ' as a single control.
        Dim folderFlow As New System.Windows.Forms.FlowLayoutPanel With {.AutoSize = True, .WrapContents = False, .Margin = New System.Windows.Forms.Padding(0)}
        folderFlow.Controls.Add(txtFolder)
        folderFlow.Controls.Add(btnBrowse)
        AddRow(table, "حفظ ملف الداتا في:", folderFlow)
        ' A blank label fills column 0, so that btnCreate lines up under the inputs in column 1.
        ' RowCount is raised by hand here, since AddRow is not used for this row.
        table.Controls.Add(New System.Windows.Forms.Label With {.Text = ""}, 0, table.RowCount)
        table.Controls.Add(btnCreate, 1, table.RowCount)
        table.RowCount += 1
        table.Controls.Add(lblProgress, 0, table.RowCount)
        table.SetColumnSpan(lblProgress, 2)
        table.RowCount += 1

        Dim hint As New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 58, .Padding = New System.Windows.Forms.Padding(10, 0, 10, 0), .ForeColor = System.Drawing.Color.DimGray, .Text = "العناوين بتتكتب بالشكل ده: 10.10.0.1\SQLEXPRESS (IP جوه الـ VPN). عنوان سيرفر الفرع ممكن يتساب فاضي دلوقتي ويتكتب بعدين." & vbCrLf & "الملف بيتعمل هنا على سيرفر الإدارة ومش محتاج اتصال بالفرع. بعد كده تنقله لسيرفر الفرع وترجّعه هناك باسم INV_DB."}
        Dim headerLabel As New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 26, .Padding = New System.Windows.Forms.Padding(10, 6, 10, 0), .Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold), .Text = "الفروع الموجودة"}

        Dim actions As New System.Windows.Forms.FlowLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 44, .Padding = New System.Windows.Forms.Padding(6)}
        actions.Controls.Add(btnEditServer)
        actions.Controls.Add(btnRenew)

        grid.Columns.Add("colId", "رقم الفرع")
        grid.Columns.Add("colName", "الفرع")
        grid.Columns.Add("colServer", "عنوان السيرفر")
        grid.Columns.Add("colSync", "المزامنة")
        grid.Columns("colId").FillWeight = 40
        grid.Columns("colSync").FillWeight = 50

        ' Docking works from the back of the z-order forward. The last-added table therefore sits
        ' at the very top, with hint and headerLabel below it, and actions sits at the bottom.
        Me.Controls.Add(grid)
        Me.Controls.Add(actions)
        Me.Controls.Add(headerLabel)
        Me.Controls.Add(hint)
        Me.Controls.Add(table)

        ' Bringing grid to the front makes it the last control laid out, so it gets only the space
        ' the docked panels leave.
        grid.BringToFront()

        txtFolder.Text = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        AddHandler btnBrowse.Click, Sub()
                                        Using dlg As New System.Windows.Forms.FolderBrowserDialog() With {.SelectedPath = txtFolder.Text}
                                            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then txtFolder.Text = dlg.SelectedPath
                                        End Using
                                    End Sub
        AddHandler btnCreate.Click, Async Sub() Await CreateAsync()
        AddHandler btnEditServer.Click, Async Sub() Await EditServerAsync()
        AddHandler btnRenew.Click, Async Sub() Await RenewAsync()
        ' Shown handlers run in the order they were added. This synchronous one fills an empty
        ' head-office address before the branch list starts loading. Any failure is swallowed, and
        ' the text box keeps whatever it held.
        AddHandler Me.Shown, Sub()
                                 Try
                                     If txtHqServer.Text.Trim() = "" Then txtHqServer.Text = WarehouseLocationHelper.GetHeadOfficeServerAddress(cs)
                                 Catch
                                 End Try
                             End Sub

        AddHandler Me.Shown, Async Sub() Await LoadBranchesAsync()
    End Sub

    Private Shared Sub AddRow(ByVal table As System.Windows.Forms.TableLayoutPanel, ByVal caption As String, ByVal control As System.Windows.Forms.Control)
        ' The current RowCount is used as the index of the new row, and then raised. For example,
        ' with 2 rows already added, the caption and control go into row 2, and RowCount becomes
        ' 3.
        Dim r As Integer = table.RowCount
        table.Controls.Add(New System.Windows.Forms.Label With {.Text = caption, .AutoSize = True, .Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)}, 0, r)
        table.Controls.Add(control, 1, r)
        table.RowCount += 1
    End Sub

    ' تحميل وعرض الفروع في الخلفية (تجنّب تجميد الواجهة عند اتصال WAN بطيء).
    Private Async Function LoadBranchesAsync() As System.Threading.Tasks.Task
        ' The value of cs is read on the UI thread, and only the local copy is passed into the
        ' worker lambda.
        Dim connectionString As String = cs
        Try
            Dim t As DataTable = Await System.Threading.Tasks.Task.Run(Function() BranchDatabaseProvisionHelper.GetExternalBranches(connectionString))

            ' The grid is cleared only after the fetch has succeeded. If the fetch throws, the
            ' rows shown before stay on screen, and the error goes to lblProgress.
            grid.Rows.Clear()
            For Each r As DataRow In t.Rows
                ' CBool turns the replication flag into one of two Arabic status words. A null
                ' flag would throw here, and the Catch below reports it.
                grid.Rows.Add(r("WarehouseID"), r("WarehouseName"), r("ServerAddress"), If(CBool(r("IsReplicationEnabled")), "شغالة", "موقوفة"))
            Next
        Catch ex As Exception
            lblProgress.ForeColor = System.Drawing.Color.DarkRed
            lblProgress.Text = "تعذر تحميل الفروع: " & ex.Message
        End Try
    End Function

    Private Async Function CreateAsync() As System.Threading.Tasks.Task
        Dim name As String = txtName.Text.Trim()
        Dim srvBranch As String = txtBranchServer.Text.Trim()
        Dim srvHq As String = txtHqServer.Text.Trim()
        Dim folder As String = txtFolder.Text.Trim()
        ' The branch server address may stay empty, because only the name and the head-office
        ' address are required.
        If name = "" OrElse srvHq = "" Then
            MessageBox.Show("اكتب اسم الفرع وعنوان سيرفر الإدارة.", Me.Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return
        End If
        If MessageBox.Show("هيتعمل فرع «" & name & "» عند الإدارة، وملف داتا فيه الأصناف والعملاء والموردين والموظفين من غير أي حركات أو أرصدة." & vbCrLf & "ممكن ياخد كام دقيقة. نكمل؟", Me.Text, Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Return
        ' This second gate runs after the user's own Yes, with an action key built from the branch
        ' name. If it returns False, nothing is changed.
        If Not frmSupportAuth.Confirm(Me, "إضافة فرع جديد", "add-branch:" & name) Then Return

        Dim connectionString As String = cs

        ' Both long actions are disabled together, so a create and a renew can never run at the
        ' same time. The Finally block turns them back on on every path.
        btnCreate.Enabled = False
        btnRenew.Enabled = False
        UseWaitCursor = True
        lblProgress.ForeColor = System.Drawing.Color.DimGray
        ' The helper calls this from the worker thread. BeginInvoke moves each message onto the UI
        ' thread, and the check skips updates once the form has been disposed.
        Dim progress As Action(Of String) = Sub(text As String)
                                                If IsDisposed Then Return
                                                BeginInvoke(New MethodInvoker(Sub() lblProgress.Text = text))
                                            End Sub
        Try
            Dim res = Await System.Threading.Tasks.Task.Run(Function()
                                                                ' These locals are read back after the call, and the
                                                                ' helper's path, branch id and error message reach
                                                                ' the UI through them.
                                                                Dim p As String = ""
                                                                Dim bid As Integer = 0
                                                                Dim err As String = ""
                                                                ' The last argument is 0 for a new branch.
                                                                ' RenewAsync passes the selected branch's id in that
                                                                ' position instead.
                                                                Dim ok As Boolean = BranchDatabaseProvisionHelper.CreateBranchPackage(connectionString, name, srvBranch, srvHq, folder, p, bid, err, progress, 0)
                                                                Return New With {.Ok = ok, .Path = p, .Id = bid, .Err = err}
                                                            End Function)
            If res.Ok Then
                lblProgress.ForeColor = System.Drawing.Color.DarkGreen
                lblProgress.Text = "تم. الفرع رقم " & res.Id.ToString() & ". الملف: " & res.Path
                MessageBox.Show("الفرع اتعمل (رقم " & res.Id.ToString() & ")، وملف الداتا جاهز:" & vbCrLf & res.Path & vbCrLf & vbCrLf &
                                "انقله لسيرفر الفرع وارجّعه هناك باسم INV_DB، وشغّل البرنامج على الفرع عليه.", Me.Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                ' Only the name is cleared, so the server addresses and the folder stay filled in
                ' for the next branch.
                txtName.Clear()
                Await LoadBranchesAsync()
            Else
                lblProgress.ForeColor = System.Drawing.Color.DarkRed
                lblProgress.Text = "تعذر: " & res.Err
                ' A failure can still leave a branch row recorded at head office. When the id is
                ' positive, the label says so and the grid is reloaded to show that row. For
                ' example, Id 7 adds a note that branch 7 was registered and can be deleted from
                ' the warehouses screen.
                If res.Id > 0 Then
                    lblProgress.Text &= "  (الفرع رقم " & res.Id.ToString() & " اتسجل عند الإدارة؛ تقدر تحذفه من شاشة المخازن)"
                    Await LoadBranchesAsync()
                End If
            End If
        Catch ex As Exception
            lblProgress.ForeColor = System.Drawing.Color.DarkRed
            lblProgress.Text = "تعذر: " & ex.Message
        Finally
            btnCreate.Enabled = True
            btnRenew.Enabled = True
            UseWaitCursor = False
        End Try
    End Function

    Private Async Function RenewAsync() As System.Threading.Tasks.Task
        ' The branch id and name come from the selected grid row, so the columns filled in
        ' LoadBranchesAsync must keep the names colId and colName.
        If grid.CurrentRow Is Nothing Then Return
        Dim branchId As Integer = Convert.ToInt32(grid.CurrentRow.Cells("colId").Value)
        Dim name As String = Convert.ToString(grid.CurrentRow.Cells("colName").Value)
        Dim srvHq As String = txtHqServer.Text.Trim()
        Dim folder As String = txtFolder.Text.Trim()
        If srvHq = "" Then
            MessageBox.Show("اكتب عنوان سيرفر الإدارة (من الفرع).", Me.Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return
        End If
        ' The confirmation text warns that, once the rebuild is done, the data received from the
        ' old branch will be cleared and its pending messages cancelled.
        If MessageBox.Show("هيتعمل ملف داتا جديد لفرع «" & name & "» بنفس الرقم (" & branchId.ToString() & ")." & vbCrLf &
                           "بعد ما يخلص، اللي الإدارة استلمته من الفرع القديم (نسخ الفواتير والأرصدة) هيتمسح، والرسايل اللي مستنياه هتتلغي." & vbCrLf &
                           "ولازم ترجّع الملف الجديد على سيرفر الفرع مكان القاعدة القديمة. نكمل؟", Me.Text, Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Warning) <> Windows.Forms.DialogResult.Yes Then Return

        Dim connectionString As String = cs

        btnRenew.Enabled = False
        btnCreate.Enabled = False
        UseWaitCursor = True
        lblProgress.ForeColor = System.Drawing.Color.DimGray
        Dim progress As Action(Of String) = Sub(text As String)
                                                If IsDisposed Then Return
                                                BeginInvoke(New MethodInvoker(Sub() lblProgress.Text = text))
                                            End Sub
        Try
            Dim res = Await System.Threading.Tasks.Task.Run(Function()
                                                                Dim p As String = ""
                                                                Dim bid As Integer = 0
                                                                Dim err As String = ""
                                                                ' An empty branch server address is passed, together
                                                                ' with the existing branch id. The helper's returned
                                                                ' id is not used, because the branch keeps its
                                                                ' number.
                                                                Dim ok As Boolean = BranchDatabaseProvisionHelper.CreateBranchPackage(connectionString, name, "", srvHq, folder, p, bid, err, progress, branchId)
                                                                Return New With {.Ok = ok, .Path = p, .Err = err}
                                                            End Function)
            If res.Ok Then
                lblProgress.ForeColor = System.Drawing.Color.DarkGreen
                lblProgress.Text = "تم. الملف: " & res.Path
                MessageBox.Show("ملف الداتا الجديد جاهز:" & vbCrLf & res.Path & vbCrLf & vbCrLf &
                                "ارجّعه على سيرفر الفرع باسم INV_DB مكان القاعدة القديمة.", Me.Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                Await LoadBranchesAsync()
            Else
                lblProgress.ForeColor = System.Drawing.Color.DarkRed
                lblProgress.Text = "تعذر: " & res.Err
            End If
        Catch ex As Exception
            lblProgress.ForeColor = System.Drawing.Color.DarkRed
            lblProgress.Text = "تعذر: " & ex.Message
        Finally
            btnRenew.Enabled = True
            btnCreate.Enabled = True
            UseWaitCursor = False
        End Try
    End Function

    Private Async Function EditServerAsync() As System.Threading.Tasks.Task
        ' Nothing happens if no row is selected.
        If grid.CurrentRow Is Nothing Then Return
        Dim branchId As Integer = Convert.ToInt32(grid.CurrentRow.Cells("colId").Value)
        Dim oldAddress As String = Convert.ToString(grid.CurrentRow.Cells("colServer").Value)
        Dim newAddress As String = InputBox("عنوان سيرفر الفرع «" & Convert.ToString(grid.CurrentRow.Cells("colName").Value) & "» زي ما الإدارة بتشوفه:", Me.Text, oldAddress)
        ' InputBox returns an empty string when it is cancelled. So a cancel, a blank entry, or an
        ' address that matches the old one after trimming all leave without writing anything.
        If String.IsNullOrWhiteSpace(newAddress) OrElse newAddress.Trim() = oldAddress.Trim() Then Return

        Dim connectionString As String = cs
        Try
            ' The grid is refreshed only after the write completes. Errors are shown in a message
            ' box instead of lblProgress.
            Await System.Threading.Tasks.Task.Run(Sub() BranchDatabaseProvisionHelper.SetBranchServerAddress(connectionString, branchId, newAddress))
            Await LoadBranchesAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
        End Try
    End Function

End Class
