' Lets the user move this device onto another warehouse location's database, or back to its own,
' by restarting the program. When the form is first shown, the list of places is fetched on a
' worker thread. Each place that is not the current one is then tested in parallel, and its grid
' row is updated through BeginInvoke as each result arrives. SelectPlace reads _places by grid row
' index, so rows must keep the list's order. Selecting a place and going home both go through
' ChangeWarehouseHelper.RestartOnPlace, which returns False when an open screen refuses to close.
Partial Public Class frmChangeWarehouse
    ''' <summary>
    ''' Holds the loaded places in grid row order. The whole list is replaced after loading, while
    ''' IsOnline on its items is written later by the background tests.
    ''' </summary>
    Private _places As New List(Of ChangeWarehouseHelper.SwitchablePlace)

    Public Sub New()
        Me.Text = "تغيير مخزن"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 10.0F)
        Me.ClientSize = New Size(560, 420)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False

        grid.Columns.Add("colId", "ك.المخزن")
        grid.Columns.Add("colName", "المخزن")
        grid.Columns.Add("colState", "الحالة")
        grid.Columns("colId").FillWeight = 30
        grid.Columns("colState").FillWeight = 45

        Dim bottom As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 50,
                                                .Padding = New Padding(6)}
        bottom.Controls.Add(btnSelect)
        bottom.Controls.Add(btnHome)
        bottom.Controls.Add(btnClose)

        lblInfo.Text = "الجهاز هيشتغل بالكامل على قاعدة المكان اللي تختاره (بيع وشراء وكل حاجة) لحد ما تقفل البرنامج أو ترجع." & vbCrLf &
                       "كل الشاشات المفتوحة هتتقفل، والبرنامج هيتفتح من جديد على المكان ده وتسجّل دخول بدرج المكان." & vbCrLf &
                       "لما تقفل البرنامج وتفتحه عادي، بيرجع لقاعدة الجهاز."
        lblInfo.Height = 70

        Me.Controls.Add(grid)
        Me.Controls.Add(bottom)
        Me.Controls.Add(lblInfo)
        grid.BringToFront()

        ' The home button appears only while the program is running on a switched location.
        btnHome.Visible = ChangeWarehouseHelper.IsSwitchedLocation

        AddHandler btnClose.Click, Sub() Me.Close()
        AddHandler btnSelect.Click, Sub() SelectPlace()
        AddHandler grid.CellDoubleClick, Sub() SelectPlace()
        AddHandler btnHome.Click, Sub()
                                      If MessageBox.Show("ترجع للقاعدة بتاعة الجهاز ده؟", Me.Text,
                                                         MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                          ' Nothing with True asks the helper to restart on the
                                          ' device's own database. False means a screen stayed
                                          ' open and nothing was switched.
                                          If Not ChangeWarehouseHelper.RestartOnPlace(Nothing, True) Then
                                              MessageBox.Show("فيه شاشة مرضيتش تتقفل (غالباً فاتورة مفتوحة). احفظها أو الغيها وجرّب تاني.", Me.Text)
                                          End If
                                      End If
                                  End Sub
        AddHandler Me.Shown, Async Sub() Await LoadPlacesAsync()
    End Sub

    ' اختيار المكان: تأكيد ثم إعادة تشغيل البرنامج على قاعدة المكان ده
    Private Sub SelectPlace()
        ' Exits when there is no current row or the row has no matching place, for example before
        ' loading has filled _places.
        If grid.CurrentRow Is Nothing OrElse grid.CurrentRow.Index >= _places.Count Then Exit Sub
        Dim sel = _places(grid.CurrentRow.Index)
        If sel.IsCurrent Then
            MessageBox.Show("إنت شغال على المكان ده دلوقتي.", Me.Text) : Exit Sub
        End If
        ' A place whose test has not finished keeps whatever IsOnline value the helper returned,
        ' so it may be refused here.
        If Not sel.IsOnline Then
            MessageBox.Show("«" & sel.Name & "» مش متاح دلوقتي (لا يعمل). اتأكد إن الـ VPN شغال على الجهازين.",
                            Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        End If
        If MessageBox.Show("الجهاز هيشتغل على قاعدة «" & sel.Name & "» (بيع وشراء وكل حاجة هتتسجل هناك)." & vbCrLf &
                           "كل الشاشات المفتوحة هتتقفل والبرنامج هيتفتح من جديد. نكمل؟",
                           Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        If Not ChangeWarehouseHelper.RestartOnPlace(sel, False) Then
            MessageBox.Show("فيه شاشة مرضيتش تتقفل (غالباً فاتورة مفتوحة). احفظها أو الغيها وجرّب تاني.",
                            Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Async Function LoadPlacesAsync() As Task
        ' The connection string is read once on the UI thread so that every worker task uses the
        ' same value.
        Dim clientCs = ModCS.cs
        Try
            ' If loading fails, the error is shown and the grid is left untouched.
            _places = Await Task.Run(Function() ChangeWarehouseHelper.GetSwitchablePlaces(clientCs))
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End Try

        grid.Rows.Clear()
        For Each pl In _places
            grid.Rows.Add(pl.WarehouseID, pl.Name, If(pl.IsCurrent, "إنت عليه دلوقتي", "جاري الفحص..."))
        Next

        ' اختبار كل سيرفر في الخلفية (اتصال حقيقي) بالتوازي
        Dim testTasks As New List(Of Task)
        ' pl and row are copied per iteration so that each continuation updates its own place and
        ' row.
        For i = 0 To _places.Count - 1
            Dim pl = _places(i)
            Dim row = i
            If pl.IsCurrent Then Continue For
            testTasks.Add(Task.Run(Function() ChangeWarehouseHelper.TestPlace(clientCs, pl.ServerAddress)).ContinueWith(
                Sub(t)
                    ' A faulted or cancelled test counts as offline, the same as a False result.
                    pl.IsOnline = (t.Status = TaskStatus.RanToCompletion AndAlso t.Result)
                    If Me.IsDisposed Then Return
                    Try
                    Me.BeginInvoke(CType(Sub()
                                             If row < grid.Rows.Count Then
                                                 ' An online place gets an empty state. An offline
                                                 ' one shows "no server address" when ServerAddress
                                                 ' is empty and "not working" otherwise. The row
                                                 ' count check skips rows cleared from the grid since
                                                 ' the test started.
                                                 grid.Rows(row).Cells("colState").Value = If(pl.IsOnline, "", If(pl.ServerAddress = "", "مفيش عنوان سيرفر", "لا يعمل"))
                                                 If Not pl.IsOnline Then
                                                     grid.Rows(row).DefaultCellStyle.ForeColor = Color.Gray
                                                 End If
                                             End If
                                         End Sub, MethodInvoker))
                    Catch ex As InvalidOperationException
                        ' The form was closed between the check and the call; nothing left to update.
                    End Try
                End Sub))
        Next
        ' The awaited tasks are the continuations, so a failing TestPlace does not fault this
        ' await.
        Await Task.WhenAll(testTasks)
    End Function
End Class
