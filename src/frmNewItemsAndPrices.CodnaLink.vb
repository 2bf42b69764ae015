' Shows and manages this pharmacy's Codna Drug catalog subscription by updating the `codnaStatus`
' banner and the `codnaJoin` button. `RefreshCodnaLink` loads the catalog access and the saved
' join request off the UI thread, asks `CheckJoin` for the request status and returns whether the
' catalog can be used. `JoinCodna` is the join handler. It refreshes an existing request that was
' not rejected, stops branches, and otherwise builds a prefilled request form whose submit button
' calls `SubmitRequest`. A dialog that closes with OK triggers a silent refresh.
#Region "Imports"

Imports ClosedXML.Excel
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports System.Threading.Tasks
Imports System.Security.Cryptography.Xml
Imports WeifenLuo.WinFormsUI.Docking

#End Region

Partial Public Class frmNewItemsAndPrices
    Inherits DockContent

#Region "Codna Drug subscription"

    ''' <summary>
    ''' Refreshes the Codna banner from the catalog access and the saved join request,
    ''' and returns whether the catalog can be used.
    ''' </summary>
    Private Async Function RefreshCodnaLink(showMessage As Boolean) As Task(Of Boolean)
        Try
            ' Creating the access and loading the join state run on the thread pool so the form
            ' stays responsive. A Nothing client means there is no usable catalog access.
            Dim client As FenvizoCatalogAccess = Await Task.Run(
                Function() FenvizoCatalogAccess.TryCreate(cs))

            Dim joinState As FenvizoCatalogAccess.JoinState = Await Task.Run(
                Function() FenvizoCatalogAccess.JoinState.Load(cs))

            ' With no saved request, the result depends only on the client. A pharmacy that has
            ' access but no request returns True and leaves the banner unchanged.
            If joinState Is Nothing Then
                If client Is Nothing Then
                    ' The branch check runs only when there is neither a client nor a request. A
                    ' branch gets an explanatory banner, no join button and False.
                    Dim isBranch As Boolean = Await Task.Run(
                        Function() Codna.Services.DriveControlService.IsParentBranch(cs))
                    If isBranch Then
                        codnaStatus.Text =
                            "الفرع بياخد اشتراك كودنا درج من الفرع الرئيسي. اعمل طلب الانضمام من الرئيسي، والاشتراك هيوصل هنا مع المزامنة."
                        codnaJoin.Visible = False
                        Return False
                    End If

                    codnaStatus.Text =
                        "الصيدلية مش مربوطة بكودنا درج. اضغط ""طلب الانضمام لكودنا درج""."
                    codnaJoin.Visible = True
                End If
                ' This is reached with a client only when no request exists, so it returns True
                ' there. An unlinked pharmacy that is not a branch returns False after the join
                ' prompt.
                Return client IsNot Nothing
            End If

            ' `Item1` is a status string that is matched below, and `Item2` is message text shown
            ' to the user.
            Dim check = Await FenvizoCatalogAccess.CheckJoin(cs)

            ' The await may finish after the form has closed, and updating controls on a disposed
            ' form would fail.
            If Me.IsDisposed Then Return False

            ' Statuses are compared as exact lowercase strings, so any other value falls to `Case
            ' Else`.
            Select Case check.Item1
                ' Active returns True here whether or not `client` was created.
                Case "active"
                    codnaJoin.Visible = False
                    codnaStatus.Text = "✓ " & check.Item2 & " اضغط بحث."
                    If showMessage Then
                        MessageBox.Show(
                            "تم تفعيل اشتراك كودنا درج وربط البرنامج." & Environment.NewLine & check.Item2,
                            "Codna Drug", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Return True

                ' The button is relabelled but left visible. Clicking it again makes `JoinCodna`
                ' re-run the refresh for this pending request.
                Case "pending"
                    codnaJoin.Text = "حالة طلب الانضمام"
                    codnaStatus.Text =
                        "طلب الانضمام رقم " & joinState.RequestId & " مستني تفعيل الاشتراك من كودنا. " &
                        "للتفعيل: واتساب 01000000000 أو sales@drug-service.example"

                ' A rejected request shows the message from the check. `JoinCodna` then lets the
                ' user submit a new request through the form.
                Case "rejected"
                    codnaStatus.Text = check.Item2

                Case Else
                    codnaStatus.Text =
                        "الصيدلية مش مربوطة بكودنا درج. اضغط ""طلب الانضمام لكودنا درج""."
            End Select

            ' Only non-active statuses reach this line, so it evaluates to False.
            Return client IsNot Nothing AndAlso check.Item1 = "active"

        Catch ex As Exception
            ' Any failure in creating the access, loading the state or checking the request ends
            ' here with a connectivity message and False.
            If Not Me.IsDisposed Then
                codnaStatus.Text = "تعذر الاتصال بكودنا درج. تحقق من الإنترنت."
            End If
            Return False
        End Try
    End Function

    ''' <summary>Opens the join dialog and submits the request to Codna drug.</summary>
    Private Async Sub JoinCodna(sender As Object, e As EventArgs)
        Dim joinState As FenvizoCatalogAccess.JoinState = Await Task.Run(
            Function() FenvizoCatalogAccess.JoinState.Load(cs))
        ' An existing request that is not rejected skips the form. The refresh shows its
        ' confirmation, and `BrowseCodna(1)` runs only if the catalog is usable.
        If joinState IsNot Nothing AndAlso joinState.Status <> "rejected" Then
            If Await RefreshCodnaLink(True) Then
                Await BrowseCodna(1)
            End If
            Exit Sub
        End If

        ' Branches cannot file their own request, so they are told to file it from the main
        ' branch.
        If Await Task.Run(Function() Codna.Services.DriveControlService.IsParentBranch(cs)) Then
            MessageBox.Show(
                "الفرع بياخد اشتراك كودنا درج من الفرع الرئيسي." & Environment.NewLine &
                "اعمل طلب الانضمام من الرئيسي، وأول ما يتفعّل هيوصل لكل الفروع لوحده.",
                "Codna Drug",
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The fields below read `profile` members directly, so `PendingProfile` must return an
        ' object here.
        Dim profile As FenvizoCatalogAccess.PharmacyProfile = Await Task.Run(Function() Codna.Services.DriveControlService.PendingProfile(cs))

        Using dlg As New Form With {
            .Text = "طلب الانضمام لكودنا درج",
            .Width = 560,
            .Height = 560,
            .StartPosition = FormStartPosition.CenterParent,
            .RightToLeft = RightToLeft.Yes,
            .RightToLeftLayout = True,
            .FormBorderStyle = FormBorderStyle.FixedDialog,
            .MaximizeBox = False,
            .MinimizeBox = False
        }

            ' There are two columns: labels take a fixed 150 pixels and text boxes take the
            ' remaining width.
            Dim info As New TableLayoutPanel With {
                .Dock = DockStyle.Fill,
                .ColumnCount = 2,
                .Padding = New Padding(12),
                .AutoScroll = True
            }
            info.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150.0F))
            info.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))

            Dim header As New Label With {
                .AutoSize = False,
                .Height = 58,
                .Dock = DockStyle.Fill,
                .Text = "بيانات الصيدلية متعبّية من البرنامج. راجعها واكتب اسمك وكلمة مرور لحسابك على موقع كودنا درج." & Environment.NewLine &
                        "الاشتراك 100 ج في الشهر، وأول ما كودنا تفعّله البرنامج هيتربط لوحده."
            }
            ' The header occupies row 0 and spans both columns, so the field rows start below it.
            info.Controls.Add(header, 0, 0)
            info.SetColumnSpan(header, 2)

            ' Controls are added without a cell position, so the panel fills the next free cell.
            ' Each label lands in column 0 with its box in column 1. The box is returned so the
            ' submit handler can read it.
            Dim addLine = Function(label As String, value As String, isPassword As Boolean,
                                   isEnglish As Boolean) As TextBox
                              Dim l As New Label With {
                                  .Text = label,
                                  .Dock = DockStyle.Top,
                                  .Height = 26,
                                  .Margin = New Padding(3, 6, 3, 0)
                              }
                              Dim t As New TextBox With {
                                  .Text = value,
                                  .Dock = DockStyle.Top,
                                  .Height = 30,
                                  .Margin = New Padding(3, 4, 3, 6)
                              }
                              If isPassword Then
                                  ' U+2022 (a bullet) masks the typed characters.
                                  t.PasswordChar = ChrW(&H2022)
                              End If
                              ' Phone, email, tax ID and password values are entered left to right
                              ' inside the right-to-left form.
                              If isEnglish Then
                                  t.RightToLeft = RightToLeft.No
                                  t.TextAlign = HorizontalAlignment.Left
                              End If
                              info.Controls.Add(l)
                              info.Controls.Add(t)
                              Return t
                          End Function

            Dim pharmacyName = addLine("اسم الصيدلية", profile.PharmacyName, False, False)
            ' The owner name and both password boxes start empty. The other fields are prefilled
            ' from the profile.
            Dim ownerName = addLine("اسم صاحب الصيدلية", "", False, False)
            Dim phone = addLine("رقم الموبايل", profile.Phone, False, True)
            Dim email = addLine("البريد الإلكتروني", profile.Email, False, True)
            Dim address = addLine("العنوان", profile.Address, False, False)
            Dim taxId = addLine("الرقم الضريبي", profile.TaxId, False, True)
            Dim password = addLine("كلمة المرور (10 حروف+)", "", True, True)
            Dim confirmPassword = addLine("تأكيد كلمة المرور", "", True, True)

            Dim submitBtn As New Button With {
                .Text = "إرسال طلب الانضمام",
                .Dock = DockStyle.Bottom,
                .Height = 42,
                .BackColor = Color.FromArgb(20, 99, 230),
                .ForeColor = Color.White,
                .FlatStyle = FlatStyle.Flat
            }

            Dim footer As New Label With {
                .Dock = DockStyle.Bottom,
                .Height = 26,
                .TextAlign = ContentAlignment.MiddleCenter,
                .Text = "للاستفسار: واتساب 01000000000 · sales@drug-service.example"
            }

            ' The Fill panel takes whatever space the two bottom-docked controls leave.
            dlg.Controls.Add(info)
            dlg.Controls.Add(footer)
            dlg.Controls.Add(submitBtn)
            ' Pressing Enter in any box clicks submit.
            dlg.AcceptButton = submitBtn

            AddHandler submitBtn.Click,
                    Sub(s, ev)
                        ' This handler neither closes the dialog nor sets its result.
                        ' `SubmitRequest` receives `dlg` and all raw field texts, including both
                        ' passwords for comparison.
                        FenvizoCatalogAccess.SubmitRequest(cs, dlg, pharmacyName.Text, ownerName.Text, phone.Text,
                                                         email.Text, address.Text, taxId.Text,
                                                         password.Text, confirmPassword.Text)
                    End Sub

            ' Only an OK result refreshes, and it does so without a message box. Cancelling leaves
            ' the banner as it was.
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Await RefreshCodnaLink(False)
            End If
        End Using
    End Sub

#End Region

End Class
