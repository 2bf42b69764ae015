''' <summary>
''' Closes the open POS shift for this user's cash point and records who receives the drawer and
''' where any transferred cash goes. Load checks the schemas, resolves the POS point, gets or
''' creates the open shift, loads the destination and receiver combos, lays out the form, applies
''' the details permission, loads the shift summary and then builds the optional foreign-currency
''' panel. Typing cash or transfer amounts recomputes remaining and difference on the cached summary
''' in memory. Save first reloads the summary and reads the currency counts, then submits a close
''' request, resubmitting once if pending invoices need confirmation. Currency drawers are closed
''' only after the pound close succeeds, and then the stored summary is completed from the form,
''' optionally printed, and the dialog returns OK.
''' </summary>
Friend Class frmPosShiftClose
    ''' <summary>
    ''' Looked up in the user's employee-security permission set; holding it shows the payment
    ''' breakdown and the details button.
    ''' </summary>
    Private Const ShiftCloseDetailsPermissionKey As String = "shift_close_details"

    Private _currentUserId As String = ""
    Private _currentUserType As String = ""

    ''' <summary>
    ''' When empty, the shift is opened with DBNull as its store.
    ''' </summary>
    Private _storeId As Integer?
    Private _storeName As String = ""
    ''' <summary>
    ''' Set once in Load by GetOrCreateOpenShiftId. RefreshSummary does nothing while it is zero or
    ''' below, and the currency drawers and the close request are both keyed on it.
    ''' </summary>
    Private _currentShiftId As Integer
    ''' <summary>
    ''' Forced refreshes replace it from the database; other refreshes only recompute its cash
    ''' fields in place from the text boxes.
    ''' </summary>
    Private _currentSummary As PosShiftHelper.PosShiftSummary = Nothing
    ''' <summary>
    ''' Stays False until the first forced load in Load finishes, so a non-forced refresh raised
    ''' during setup cannot load the summary from the database by itself.
    ''' </summary>
    Private _summaryLoadAllowed As Boolean
    ''' <summary>
    ''' Built in code rather than the designer. ApplySimplifiedLayout adds it once, and it is
    ''' visible only for user type "Admin"; while hidden it never counts as checked.
    ''' </summary>
    Private ReadOnly _chkFinalClose As New CheckBox

    ' ----- عملات الدرج: لوحة العد ونقل المبالغ (تظهر فقط لو فيه عملات أجنبية في الدرج) -----
    Private _currencyDrawers As New List(Of CurrencyShiftHelper.ShiftCurrencyDrawer)
    ''' <summary>
    ''' Stays Nothing when there are no foreign drawers; ReadCurrencyCounts then returns an empty
    ''' list and the pound close goes ahead alone.
    ''' </summary>
    Private _currencyGrid As DataGridView

    ''' <summary>
    ''' يحمل الدروج الأجنبية المفتوحة في الشيفت، ويبني لوحة جانبية لعدّ العملات وتوزيعها قبل
    ''' التسليم. ملهوش لازمة لو ما فيش إلا جنيه — بس يفضّي المجموعة ويرجع.
    ''' </summary>
    Private Sub InitializeCurrencyDrawers()
        Try
            ' لو عملات الدرج مقفولة من الإعدادات المالية ما نحمّلش دروج أجنبية خالص —
            ' الدرج بالجنيه لسه بيتقفل بشكل طبيعي والكود يكمّل بدون ما يظهر أي حاجة.
            Dim setting = CurrencyHelper.LoadCurrencySettings(cs)
            ' A missing settings object counts as enabled, so drawers load unless the settings
            ' explicitly turn them off.
            If setting IsNot Nothing AndAlso Not setting.ShowShiftCurrencies Then
                _currencyDrawers = New List(Of CurrencyShiftHelper.ShiftCurrencyDrawer)()
                Return
            End If
            _currencyDrawers = CurrencyShiftHelper.LoadShiftCurrencyDrawers(
                cs, FinanceRuntimeContext.CurrentPosPointId, _currentShiftId)
        Catch ex As Exception
            ' Any load failure empties the list, so no panel is built and the pound drawer can
            ' still be closed; the message points the user to a manual transfer.
            _currencyDrawers = New List(Of CurrencyShiftHelper.ShiftCurrencyDrawer)()
            MessageBox.Show("تعذر تحميل أدراج العملات:" & vbCrLf & ex.Message &
                            vbCrLf & vbCrLf & "الأدراج لسه بفلوسها؛ حوّل يدوي من «حسابات ← خزن وأدراج العملات الأجنبية».",
                            "عملات الدرج", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' With no foreign drawers the form keeps its size and no grid exists.
        If _currencyDrawers.Count = 0 Then Exit Sub

        ' Placed at x=440, just right of the 430-wide main layout; its height follows the client
        ' height less 64.
        Dim pane As New GroupBox With {
            .Text = "عملات الدرج",
            .Location = New Point(440, 52),
            .Size = New Size(520, Me.ClientSize.Height - 64),
            .Font = New Font("Tahoma", 9.0!, FontStyle.Bold)
        }

        ' Height is a 46 px header plus 30 px per drawer, so three drawers give 136 px and every
        ' row shows without scrolling.
        _currencyGrid = New DataGridView With {
            .Dock = DockStyle.Top,
            .Height = 46 + _currencyDrawers.Count * 30,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.CellSelect,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
            .BackgroundColor = Color.White,
            .BorderStyle = BorderStyle.None,
            .EditMode = DataGridViewEditMode.EditOnEnter,
            .Font = New Font("Tahoma", 9.0!)
        }
        _currencyGrid.RowTemplate.Height = 28

        ' Builds the three read-only information columns; only the counted, transfer and safe
        ' columns accept edits.
        Dim addTextCol = Function(name As String, header As String, weight As Single) As DataGridViewTextBoxColumn
                             Return New DataGridViewTextBoxColumn With {
                                 .Name = name, .HeaderText = header, .ReadOnly = True, .FillWeight = weight}
                         End Function
        _currencyGrid.Columns.Add(addTextCol("colCode", "العملة", 50))
        _currencyGrid.Columns.Add(addTextCol("colBalance", "في الدرج", 70))
        _currencyGrid.Columns.Add(addTextCol("colSales", "مبيعات الوردية", 70))
        Dim colActual As New DataGridViewTextBoxColumn With {
            .Name = "colActual", .HeaderText = "المعدود", .FillWeight = 70}
        colActual.DefaultCellStyle.BackColor = Color.LightYellow
        _currencyGrid.Columns.Add(colActual)
        _currencyGrid.Columns.Add(New DataGridViewTextBoxColumn With {
            .Name = "colTransfer", .HeaderText = "تحويل", .FillWeight = 70})
        ' عمود خزنة العملة المنقول إليها: كومبو بداخله كل خزن العملة دي.
        _currencyGrid.Columns.Add(New DataGridViewComboBoxColumn With {
            .Name = "colSafe", .HeaderText = "إلى خزنة", .FillWeight = 120,
            .FlatStyle = FlatStyle.Flat, .DisplayMember = "Value", .ValueMember = "Key"})

        For Each d In _currencyDrawers
            ' Cell values follow column order: code, balance with symbol, shift sales, blank
            ' counted, blank transfer, no safe.
            Dim rowIndex = _currencyGrid.Rows.Add(d.CurrencyCode, d.Balance.ToString("0.00") & " " & d.Symbol,
                                                  d.ShiftSales.ToString("0.00"), "", "", Nothing)
            ' Each combo cell gets its own data source because each currency has its own list of
            ' safes; Key is stored and Value is shown.
            Dim safeCell = CType(_currencyGrid.Rows(rowIndex).Cells("colSafe"), DataGridViewComboBoxCell)
            safeCell.DataSource = d.Safes.ToList()
            safeCell.DisplayMember = "Value"
            safeCell.ValueMember = "Key"
            ' The first safe is preselected. With no safes the cell stays empty and
            ' ReadCurrencyCounts reads destination 0.
            If d.Safes.Count > 0 Then safeCell.Value = d.Safes(0).Key
            ' The drawer kept in Tag lets ReadCurrencyCounts map each row back to its account
            ' without relying on row order.
            _currencyGrid.Rows(rowIndex).Tag = d
        Next

        ' Suppresses the grid's default error dialog, for example when a combo cell holds a value
        ' missing from its list.
        AddHandler _currencyGrid.DataError, Sub(s, e) e.ThrowException = False

        Dim hint As New Label With {
            .Dock = DockStyle.Top,
            .Height = 64,
            .Padding = New Padding(4, 8, 4, 0),
            .Font = New Font("Tahoma", 8.5!),
            .ForeColor = Color.DimGray,
            .Text = "اكتب المعدود في كل درج. الفرق بيتسجل عجز أو زيادة، والتحويل بيروح خزنة العملة، والباقي بيفضل في الدرج للوردية الجاية." & vbCrLf &
                    "العملة اللي ما اتكتبلهاش معدود بتفضل زي ما هي."
        }

        ' Added before the grid. WinForms docks the last-added control first, so the grid takes
        ' the top edge and the hint sits below it.
        pane.Controls.Add(hint)
        pane.Controls.Add(_currencyGrid)
        Me.Controls.Add(pane)

        ' زوّد عرض الفورم عشان تفضل لوحة الدرج المنفصلة في الجنب
        Me.ClientSize = New Size(Me.ClientSize.Width + 530, Me.ClientSize.Height)
        CenterAfterResize()

    End Sub

    ''' <summary>يعيد توسيط الفورم بعد تغيير حجمه.</summary>
    Private Sub CenterAfterResize()
        ' Centers over the owner when there is one and it is not minimized; otherwise centers on
        ' the working area of the screen under the cursor.
        Dim area As Rectangle = If(Me.Owner Is Nothing OrElse Me.Owner.WindowState = FormWindowState.Minimized,
                                    Screen.FromPoint(Cursor.Position).WorkingArea,
                                    Me.Owner.Bounds)
        Dim targetScreen = Screen.FromRectangle(area)
        Dim workingArea = targetScreen.WorkingArea
        Dim x = area.Left + (area.Width - Me.Width) \ 2
        Dim y = area.Top + (area.Height - Me.Height) \ 2
        ' Clamps the position into the working area. For example, a 960-wide form centered on an
        ' 800-wide owner at Left 0 gives x=-80, which is clamped to workingArea.Left.
        x = Math.Max(workingArea.Left, Math.Min(x, workingArea.Right - Me.Width))
        y = Math.Max(workingArea.Top, Math.Min(y, workingArea.Bottom - Me.Height))
        ' Manual start position makes the computed Location stick even before the form is shown.
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(x, y)
    End Sub

    ''' <summary>
    ''' Returns True with Nothing for a blank cell, so "not counted" stays distinct from 0; returns
    ''' False only for non-numeric text. The Arabic decimal mark becomes a dot and commas are
    ''' dropped as thousands separators before an invariant parse, so "1,250٫5" reads as 1250.5.
    ''' </summary>
    Private Shared Function ParseCurrencyCell(value As Object, ByRef result As Decimal?) As Boolean
        Dim t = Convert.ToString(value).Trim().Replace("٫", ".").Replace(",", "")
        If t = "" Then
            result = Nothing
            Return True
        End If
        Dim d As Decimal
        If Not Decimal.TryParse(t, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, d) Then Return False
        result = d
        Return True
    End Function

    ''' <summary>يقرأ الفلوس اللي اتكتبت في اللوحة الجانبية ويتحقق منها.</summary>
    Private Function ReadCurrencyCounts() As List(Of CurrencyShiftHelper.ShiftCurrencyCount)
        Dim counts As New List(Of CurrencyShiftHelper.ShiftCurrencyCount)()
        ' No grid means no foreign drawers. An empty list, not Nothing, tells btnSave_Click to
        ' carry on.
        If _currencyGrid Is Nothing Then Return counts
        ' Commits the cell still being edited so its typed value is read.
        _currencyGrid.EndEdit()

        For Each row As DataGridViewRow In _currencyGrid.Rows
            Dim d = CType(row.Tag, CurrencyShiftHelper.ShiftCurrencyDrawer)
            Dim actual As Decimal?
            Dim transfer As Decimal?
            If Not ParseCurrencyCell(row.Cells("colActual").Value, actual) OrElse
               Not ParseCurrencyCell(row.Cells("colTransfer").Value, transfer) Then
                MessageBox.Show("المبلغ في سطر " & d.CurrencyCode & " مش رقم.", "عملات الدرج",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Returning Nothing aborts the whole save; btnSave_Click exits on it.
                Return Nothing
            End If
            ' An empty or non-numeric safe value leaves 0, which is passed on to the validation
            ' below.
            Dim destinationId As Integer = 0
            Integer.TryParse(Convert.ToString(row.Cells("colSafe").Value), destinationId)
            ' A blank transfer becomes 0 while a blank count stays Nothing, so an uncounted drawer
            ' keeps its balance, as the hint text tells the user.
            counts.Add(New CurrencyShiftHelper.ShiftCurrencyCount With {
                .AccountID = d.AccountID,
                .CurrencyCode = d.CurrencyCode,
                .Actual = actual,
                .Transfer = If(transfer, 0D),
                .DestinationAccountID = destinationId
            })
        Next

        ' التحقق من مبالغ العملات قبل الترحيل
        Dim valError = CurrencyShiftHelper.ValidateShiftCurrencyCounts(_currencyDrawers, counts)
        ' Any non-empty validation message blocks the save.
        If valError <> "" Then
            MessageBox.Show(valError, "عملات الدرج", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End If

        ' لو فيه فرق في العد (عجز/زيادة) نحذر قبل الترحيل عشان اليوزر يلاحظ
        Dim discrepancies As New List(Of String)()
        ' Only counted drawers are compared. First always finds a match because every count was
        ' built from a row tag taken from _currencyDrawers.
        For Each c In counts.Where(Function(x) x.Actual.HasValue)
            Dim d = _currencyDrawers.First(Function(x) x.AccountID = c.AccountID)
            ' A balance of 100 counted as 95 gives -5, listed as a shortage of 5; counted as 102.5
            ' it gives a surplus of 2.5.
            Dim diff As Decimal = c.Actual.Value - d.Balance
            If diff <> 0 Then
                discrepancies.Add(If(diff < 0, "عجز ", "زيادة ") & Math.Abs(diff).ToString("0.##") & " " & d.CurrencyCode)
            End If
        Next
        If discrepancies.Count > 0 Then
            ' Any answer but Yes returns Nothing, cancelling the close before the pound shift is
            ' posted.
            If MessageBox.Show("فيه فرق في عدّ العملات:" & vbCrLf & String.Join(vbCrLf, discrepancies) &
                               vbCrLf & vbCrLf & "تكمّل التسليم؟", "عملات الدرج",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Return Nothing
        End If

        Return counts
    End Function

    ''' <summary>يقفل أدراج العملات بعد نجاح تسليم الجنيه.</summary>
    Private Sub CloseCurrencyDrawers(shiftId As Integer, counts As List(Of CurrencyShiftHelper.ShiftCurrencyCount))
        ' Nothing or an empty list means there are no foreign drawers to close.
        If counts Is Nothing OrElse counts.Count = 0 Then Exit Sub
        Try
            CurrencyShiftHelper.CloseShiftCurrencies(cs, shiftId, counts, txtNotes.Text)
        Catch ex As Exception
            MessageBox.Show("اتسلم درج الجنيه، لكن تسليم أدراج العملات ما اتسجلش:" & vbCrLf & ex.Message &
                            vbCrLf & vbCrLf & "الأدراج لسه بفلوسها؛ حوّل يدوي من «حسابات ← خزن وأدراج العملات الأجنبية».",
                            "عملات الدرج", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless constructor, used by the designer.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(currentUserId As String,
                   currentUserType As String,
                   storeId As Integer?,
                   storeName As String)
        ' Runs InitializeComponent first; null arguments become empty trimmed strings.
        MyClass.New()
        _currentUserId = If(currentUserId, "").Trim()
        _currentUserType = If(currentUserType, "").Trim()
        _storeId = storeId
        _storeName = If(storeName, "").Trim()
    End Sub

    Private Sub frmPosShiftClose_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Skips all database work while the form is open in the designer.
        If ComponentModel.LicenseManager.UsageMode = ComponentModel.LicenseUsageMode.Designtime Then Exit Sub

        txtCurrentUser.Text = _currentUserId
        txtCurrentUserName.Text = PosShiftHelper.GetUserDisplayName(cs, _currentUserId)

        ' If either schema check fails, the form closes before any shift is created.
        If Not PosShiftHelper.EnsurePosShiftSchema(cs) Then
            Close()
            Exit Sub
        End If
        If Not FinanceAccountHelper.EnsureFinanceAccountSchema(cs) Then
            Close()
            Exit Sub
        End If
        ' Falls back to the default POS point when none is set in the runtime context, and caches
        ' its name for the shift and the cash point box.
        If FinanceRuntimeContext.CurrentPosPointId <= 0 Then
            FinanceRuntimeContext.CurrentPosPointId = AppRuntimeSettings.GetDefaultPosPointId()
            FinanceRuntimeContext.CurrentPosPointName = FinanceAccountHelper.GetFinanceAccountName(cs, FinanceRuntimeContext.CurrentPosPointId)
        End If
        ' Returns the user's existing open shift or creates one. A missing store or a non-positive
        ' POS point is passed as DBNull.
        _currentShiftId = PosShiftHelper.GetOrCreateOpenShiftId(cs,
                                                               _currentUserId,
                                                               If(_storeId.HasValue, CObj(_storeId.Value), DBNull.Value),
                                                               _storeName,
                                                               If(FinanceRuntimeContext.CurrentPosPointId > 0, CObj(FinanceRuntimeContext.CurrentPosPointId), DBNull.Value),
                                                               FinanceRuntimeContext.CurrentPosPointName)
        txtCashPoint.Text = FinanceRuntimeContext.CurrentPosPointName
        ' Lookups load when the close screen opens.
        Using OpenPerfTrace.StepTimer("ShiftClose", "accounts + users")
            ' Combos are filled before the layout and the first summary, so both are ready when
            ' RefreshSummary runs.
            LoadDestinationAccounts()
            LoadReceiverUsers()
        End Using
        ' Layout runs before the permission step because it makes txtDrawerFeed visible, and the
        ' permission step may hide it again.
        ApplySimplifiedLayout()
        ApplyShiftCloseDetailsPermission()
        Using OpenPerfTrace.StepTimer("ShiftClose", "shift totals")
            ' Forced load; _summaryLoadAllowed is only set once it has finished.
            RefreshSummary(True)
        End Using
        _summaryLoadAllowed = True
        Using OpenPerfTrace.StepTimer("ShiftClose", "currency drawers")
            ' Runs last because it sizes its panel from the ClientSize set by the layout and then
            ' widens the form.
            InitializeCurrencyDrawers()
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the designer texts and positions with one 430x670 column: labels on the right at
    ''' x=272 and inputs to their left.
    ''' </summary>
    Private Sub ApplySimplifiedLayout()
        Text = "تسليم درج نقطة البيع"
        headerLabel.Text = Text
        btnSave.Text = "حفظ  S"
        btnDetails.Text = "تفاصيل"
        btnClose.Text = "إغلاق  C"

        lblShiftSerial.Visible = False
        txtShiftSerial.Visible = False
        lblCurrentUserName.Visible = False
        txtCurrentUserName.Visible = False
        lblCashPoint.Visible = False
        txtCashPoint.Visible = False
        ' These boxes are hidden but RefreshSummary still fills them, and the final-close prompt
        ' reads txtCashPoint.Text.
        txtDifference.Visible = False

        headerLabel.Height = 44
        headerLabel.Font = New Font("Tahoma", 13.0!, FontStyle.Bold)
        lblCurrentUser.Text = "المستخدم الحالي :"
        lblOpeningBalance.Text = "الرصيد الافتتاحي :"
        lblStartAt.Text = "بداية الفترة :"
        ' txtExpectedCash is relabeled, and RefreshSummary fills it with CreditSales rather than
        ' expected cash.
        lblExpectedCash.Text = "الآجل :"
        lblActualCash.Text = "النقدية بالدرج :"
        lblTransferAmount.Text = "تحويل مبلغ :"
        lblDestination.Text = "إلى :"
        lblRemaining.Text = "الباقي :"
        lblDifference.Text = "بيانات المستلم"
        lblReceiverUser.Text = "اسم المستخدم :"
        lblCurrentPassword.Text = "كلمة المرور :"
        lblNotes.Text = "ملاحظات :"
        lblDrawerFeed.Text = "التغذية"
        lblDrawerFeed.TextAlign = ContentAlignment.MiddleCenter
        lblDrawerFeed.Text = "ملخص الفواتير :"

        lblCurrentUser.Location = New Point(272, 60)
        txtCurrentUser.Location = New Point(18, 60)
        txtCurrentUser.Size = New Size(244, 24)

        lblOpeningBalance.Location = New Point(272, 94)
        txtOpeningBalance.Location = New Point(134, 94)
        txtOpeningBalance.Size = New Size(128, 24)
        txtOpeningBalance.ForeColor = Color.Red

        lblStartAt.Location = New Point(272, 128)
        txtStartAt.Location = New Point(80, 128)
        txtStartAt.Size = New Size(182, 24)
        txtStartAt.ForeColor = Color.Blue

        lblExpectedCash.Location = New Point(272, 162)
        txtExpectedCash.Location = New Point(134, 162)
        txtExpectedCash.Size = New Size(128, 24)
        txtExpectedCash.ForeColor = Color.Black

        lblDrawerFeed.Location = New Point(18, 201)
        lblDrawerFeed.Size = New Size(391, 28)
        lblDrawerFeed.BackColor = Color.Gainsboro
        lblDrawerFeed.ForeColor = Color.Black
        lblDrawerFeed.BorderStyle = BorderStyle.FixedSingle
        ' Shown here; ApplyShiftCloseDetailsPermission runs next and may hide it.
        txtDrawerFeed.Visible = True
        txtDrawerFeed.Location = New Point(18, 231)
        txtDrawerFeed.Size = New Size(391, 56)
        txtDrawerFeed.Multiline = True
        txtDrawerFeed.ReadOnly = True
        txtDrawerFeed.BackColor = Color.White
        txtDrawerFeed.ForeColor = Color.DarkSlateGray
        txtDrawerFeed.TextAlign = HorizontalAlignment.Center

        lblActualCash.Location = New Point(272, 297)
        txtActualCash.Location = New Point(134, 297)
        txtActualCash.Size = New Size(128, 24)

        lblTransferAmount.Location = New Point(272, 331)
        txtTransferAmount.Location = New Point(134, 331)
        txtTransferAmount.Size = New Size(128, 24)

        lblDestination.Location = New Point(272, 365)
        cmbDestination.Location = New Point(18, 365)
        cmbDestination.Size = New Size(176, 24)

        lblRemaining.Location = New Point(272, 399)
        txtRemaining.Location = New Point(134, 399)
        txtRemaining.Size = New Size(128, 24)

        lblDifference.Location = New Point(18, 439)
        lblDifference.Size = New Size(391, 28)
        lblDifference.BackColor = Color.Gainsboro
        lblDifference.ForeColor = Color.Black
        lblDifference.BorderStyle = BorderStyle.FixedSingle

        lblReceiverUser.Location = New Point(272, 478)
        cmbReceiverUser.Location = New Point(54, 478)
        cmbReceiverUser.Size = New Size(208, 24)

        lblCurrentPassword.Location = New Point(272, 512)
        txtCurrentPassword.Location = New Point(54, 512)
        txtCurrentPassword.Size = New Size(208, 24)

        lblNotes.Location = New Point(272, 546)
        txtNotes.Location = New Point(54, 546)
        txtNotes.Size = New Size(208, 28)
        txtNotes.Multiline = False

        _chkFinalClose.Text = "قفل نهائي بدون فتح شيفت جديد (درج مش هيتشغل عليه)"
        _chkFinalClose.RightToLeft = RightToLeft.Yes
        _chkFinalClose.AutoSize = False
        _chkFinalClose.Location = New Point(18, 582)
        _chkFinalClose.Size = New Size(391, 24)
        _chkFinalClose.ForeColor = Color.DarkRed
        ' Only an exact "Admin" type, ignoring case, shows the box; this is narrower than
        ' IsCurrentShiftUserAdminType.
        _chkFinalClose.Visible = String.Equals(GetCurrentShiftUserType(), "Admin", StringComparison.OrdinalIgnoreCase)
        ' The guard stops the checkbox being added twice if the layout runs again.
        If Not Me.Controls.Contains(_chkFinalClose) Then Me.Controls.Add(_chkFinalClose)

        btnClose.Location = New Point(54, 616)
        btnDetails.Location = New Point(164, 616)
        btnSave.Location = New Point(274, 616)

        ' The base size, which InitializeCurrencyDrawers later widens when foreign drawers exist.
        ClientSize = New Size(430, 670)
    End Sub

    Private Function GetCurrentShiftUserType() As String
        ' The type passed to the constructor wins. Otherwise the main menu's user-type label is
        ' read, and any error there yields "".
        Dim currentUserType As String = If(_currentUserType, "").Trim()
        If currentUserType <> "" Then Return currentUserType

        Try
            Dim mainMenu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault()
            If mainMenu IsNot Nothing AndAlso mainMenu.lblUserType IsNot Nothing Then
                currentUserType = If(mainMenu.lblUserType.Text, "").Trim()
            End If
        Catch
            currentUserType = ""
        End Try

        Return currentUserType
    End Function

    Private Function IsCurrentShiftUserAdminType() As Boolean
        Dim currentUserType = GetCurrentShiftUserType().ToLowerInvariant()
        ' Substring matching means "SuperAdmin" or any type containing "مدير" counts. "manager" is
        ' listed on its own because it contains no "admin".
        Return currentUserType = "admin" OrElse
               currentUserType = "administrator" OrElse
               currentUserType = "manager" OrElse
               currentUserType.Contains("admin") OrElse
               currentUserType.Contains("مدير")
    End Function

    Private Function GetCurrentShiftUserPermissionKeys() As HashSet(Of String)
        ' Case-insensitive set. Any failure loading security leaves it empty, which denies the
        ' permission.
        Dim keys = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim userId = If(_currentUserId, "").Trim()
        If userId = "" Then Return keys

        Try
            keys.UnionWith(EmployeeHelper.GetUserSecurity(cs, userId).PermissionKeys)
        Catch
        End Try

        Return keys
    End Function

    Private Function CanViewShiftCloseDetails() As Boolean
        Dim userId = If(_currentUserId, "").Trim()
        If userId = "" Then Return False

        ' Admin-type users outside employee security always see details. Users under employee
        ' security need the key. Non-admin users outside employee security never see them.
        If IsCurrentShiftUserAdminType() AndAlso
           Not EmployeeHelper.CurrentUserUsesEmployeeSecurity(cs, userId) Then
            Return True
        End If

        If Not EmployeeHelper.CurrentUserUsesEmployeeSecurity(cs, userId) Then Return False

        Return GetCurrentShiftUserPermissionKeys().Contains(ShiftCloseDetailsPermissionKey)
    End Function

    ''' <summary>
    ''' Hides the summary label, the breakdown box and the details button, and clears the box text.
    ''' </summary>
    Private Sub ApplyShiftCloseDetailsPermission()
        Dim canViewDetails = CanViewShiftCloseDetails()

        If lblDrawerFeed IsNot Nothing Then lblDrawerFeed.Visible = canViewDetails
        If txtDrawerFeed IsNot Nothing Then
            txtDrawerFeed.Visible = canViewDetails
            If Not canViewDetails Then txtDrawerFeed.Text = ""
        End If
        If btnDetails IsNot Nothing Then
            btnDetails.Visible = canViewDetails
            btnDetails.Enabled = canViewDetails
        End If
    End Sub

    Private Sub UpdatePaymentSummaryDisplay()
        If _currentSummary Is Nothing Then
            txtDrawerFeed.Text = ""
            Exit Sub
        End If
        If Not CanViewShiftCloseDetails() Then
            txtDrawerFeed.Text = ""
            Exit Sub
        End If

        ' Net figures are sales minus returns; card sales of 500 with 50 in card returns show 450.
        Dim lines As String = "نقدي: " & _currentSummary.CashSales.ToString("0.00") & " | توصيل: " & _currentSummary.HomeDeliveryCashSales.ToString("0.00") & vbCrLf &
                              "صافي الفيزا: " & (_currentSummary.CardSales - _currentSummary.VisaBankReturns).ToString("0.00") & " | صافي إنستا باي: " & (_currentSummary.InstaPaySales - _currentSummary.InstaPayReturns).ToString("0.00") & vbCrLf &
                              "صافي المحفظة: " & (_currentSummary.WalletSales - _currentSummary.WalletReturns).ToString("0.00") & " | صافي الآجل: " & (_currentSummary.CreditSales - _currentSummary.CreditReturns).ToString("0.00") & " | تعاقد: " & _currentSummary.ContractSales.ToString("0.00")

        ' The pound change given on foreign-currency invoices is shown only when it is non-zero.
        If _currentSummary.ForeignSaleEgpChange <> 0D Then
            lines &= vbCrLf & "باقي بالجنيه لفواتير العملة: " & _currentSummary.ForeignSaleEgpChange.ToString("0.00")
        End If

        ' تفاصيل مبيعات العملات الأجنبية (بالعملة الأصلية لكل واحدة) — مهم عشان عجز/زيادة العملة
        ' يتفسر من المبلغ المسجل بيها مش من الرقم بالجنيه.
        For Each l In _currentSummary.CurrencyLines
            lines &= vbCrLf & "مبيعات " & l.CurrencyCode & ": " & l.Sales.ToString("0.##")
        Next

        ' Assigns only when the text changes, because txtDrawerFeed.TextChanged calls
        ' RefreshSummary, which calls back here; equal text ends that cycle.
        If txtDrawerFeed.Text <> lines Then txtDrawerFeed.Text = lines
    End Sub

    Private Sub LoadDestinationAccounts()
        ' Safes and POS points, filtered down to the accounts the user has cash access to.
        Dim dt = FinanceAccountHelper.GetFinanceAccountsForCombo(cs, FinanceAccountType.Safe, FinanceAccountType.PosPoint)
        dt = EmployeeHelper.FilterFinanceAccountsByCashAccess(dt, cs, If(_currentUserId, "").Trim())
        Dim blank = dt.NewRow()
        blank("AccountID") = 0
        blank("DisplayText") = ""
        blank("AccountName") = ""
        blank("AccountType") = 0
        ' A blank row with AccountID 0 goes at the top; btnSave_Click treats 0 as no destination.
        dt.Rows.InsertAt(blank, 0)

        cmbDestination.DisplayMember = "DisplayText"
        cmbDestination.ValueMember = "AccountID"
        ' Clearing DataSource first forces a full rebind of the new table.
        cmbDestination.DataSource = Nothing
        cmbDestination.DataSource = dt
        Dim defaultSafeId = AppRuntimeSettings.GetDefaultSafeId()
        If cmbDestination.Items.Count > 0 Then
            If defaultSafeId > 0 Then
                cmbDestination.SelectedValue = defaultSafeId
            Else
                cmbDestination.SelectedValue = 0
            End If
            ' If the default safe is missing from the filtered list, SelectedValue leaves no
            ' selection, so the blank row is selected instead.
            If cmbDestination.SelectedIndex < 0 Then cmbDestination.SelectedIndex = 0
        Else
            cmbDestination.SelectedIndex = -1
        End If
    End Sub

    Private Sub LoadReceiverUsers()
        Dim dt = PosShiftHelper.GetActiveUsersTable(cs)
        If Not dt.Columns.Contains("DisplayText") Then
            dt.Columns.Add("DisplayText", GetType(String))
        End If

        For Each row As DataRow In dt.Rows
            Dim uid = (If(row("UserID"), "")).ToString().Trim()
            Dim uname = (If(row("UserName"), "")).ToString().Trim()
            ' Shows the user name, or the user ID when the name is blank.
            row("DisplayText") = If(uname <> "", uname, uid)
        Next

        cmbReceiverUser.DataSource = Nothing
        cmbReceiverUser.DisplayMember = "DisplayText"
        cmbReceiverUser.ValueMember = "UserID"
        cmbReceiverUser.DataSource = dt

        ' Preselects the closing user as receiver, falling back to the first row when that ID is
        ' absent.
        If _currentUserId <> "" Then cmbReceiverUser.SelectedValue = _currentUserId
        If cmbReceiverUser.SelectedIndex < 0 AndAlso cmbReceiverUser.Items.Count > 0 Then cmbReceiverUser.SelectedIndex = 0
    End Sub

    Private Sub RefreshSummary(Optional reload As Boolean = False)
        If _currentShiftId <= 0 Then Exit Sub

        Dim actualCash = ParseDecimal(txtActualCash.Text)
        Dim transferAmount = ParseDecimal(txtTransferAmount.Text)

        ' Reloads from the database on a forced call or when no summary is cached yet, passing the
        ' typed cash and transfer.
        If reload OrElse _currentSummary Is Nothing Then
            ' Before the first forced load, non-forced calls do nothing.
            If Not reload AndAlso Not _summaryLoadAllowed Then Exit Sub
            _currentSummary = PosShiftHelper.GetPosShiftSummary(cs, _currentShiftId, 0D, actualCash, transferAmount)
        Else
            _currentSummary.ActualCash = Math.Round(actualCash, 2)
            _currentSummary.TransferAmount = Math.Round(transferAmount, 2)
            ' Counted 1000 with a transfer of 700 gives 300 remaining; against expected cash of
            ' 980 the difference is 20.
            _currentSummary.RemainingAmount = Math.Round(_currentSummary.ActualCash - _currentSummary.TransferAmount, 2)
            _currentSummary.DifferenceAmount = Math.Round(_currentSummary.ActualCash - _currentSummary.ExpectedCash, 2)
        End If

        txtShiftSerial.Text = _currentSummary.ShiftID.ToString()
        txtCashPoint.Text = If(_currentSummary.CashPointName, "").Trim()
        txtOpeningBalance.Text = _currentSummary.OpeningBalance.ToString("0.00")
        txtExpectedCash.Text = _currentSummary.CreditSales.ToString("0.00")
        txtRemaining.Text = _currentSummary.RemainingAmount.ToString("0.00")
        txtDifference.Text = _currentSummary.DifferenceAmount.ToString("0.00")
        ' Date.MinValue stands for no opening time, so the box is cleared.
        If _currentSummary.OpenedAt <> Date.MinValue Then
            txtStartAt.Text = _currentSummary.OpenedAt.ToString("dd/MM/yyyy hh:mm tt")
        Else
            txtStartAt.Text = ""
        End If
        ' Differences within 0.004 count as balanced and show green; anything larger shows red.
        txtDifference.ForeColor = If(Math.Abs(_currentSummary.DifferenceAmount) > 0.004D, Color.Red, Color.ForestGreen)
        txtCurrentUser.Text = If(txtCurrentUserName.Text.Trim() <> "", txtCurrentUserName.Text.Trim(), _currentUserId)

        UpdatePaymentSummaryDisplay()
    End Sub

    Private Sub InputValue_TextChanged(sender As Object, e As EventArgs) Handles txtActualCash.TextChanged, txtDrawerFeed.TextChanged, txtTransferAmount.TextChanged
        ' Each keystroke triggers a non-forced refresh, which stays in memory once a summary
        ' exists.
        RefreshSummary(False)
    End Sub

    Private Sub cmbDestination_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDestination.SelectedIndexChanged
        RefreshSummary(False)
    End Sub

    Private Sub btnDetails_Click(sender As Object, e As EventArgs) Handles btnDetails.Click
        ' Permission is checked again when the button is clicked. The forced reload gives the
        ' dialog current database totals together with the typed values.
        If Not CanViewShiftCloseDetails() Then
            MessageBox.Show("ليست لديك صلاحية عرض تفاصيل تسليم الدرج.", "صلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        RefreshSummary(True)
        If _currentSummary Is Nothing Then Exit Sub
        Using dlg As New frmPosShiftCloseDetails(_currentSummary)
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' A forced reload just before saving makes sure there is a current summary for the shift.
        RefreshSummary(True)
        If _currentSummary Is Nothing Then
            MessageBox.Show("لا توجد بيانات شيفت متاحة.", "تسليم درج نقطة البيع", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Stays Nothing for the blank row, whose ID is 0, or for an unparseable value.
        Dim destinationAccountId As Integer? = Nothing

        ' Read the selected destination AccountID (not the account name)
        If cmbDestination.SelectedValue IsNot Nothing Then
            Dim parsedId As Integer
            If Integer.TryParse(cmbDestination.SelectedValue.ToString(), parsedId) AndAlso parsedId > 0 Then
                destinationAccountId = parsedId
            End If
        End If

        ' عملات الدرج لازم تتعدّ وتتراجع قبل ما الجنيه يترحّل — لو اليوزر ألغى السؤال نوقف التسليم.
        Dim currencyCounts = ReadCurrencyCounts()
        ' Nothing means invalid input or a declined discrepancy prompt; nothing has been posted
        ' yet.
        If currencyCounts Is Nothing Then Exit Sub

        ' DrawerFeedAmount is always 0. OpenNextShift is False only when the admin checkbox is
        ' both visible and checked.
        Dim req As New PosShiftHelper.PosShiftCloseRequest With {
            .ShiftID = _currentShiftId,
            .ClosedByUserID = _currentUserId,
            .RecipientUserID = GetSelectedReceiverUserId(),
            .DrawerFeedAmount = 0D,
            .ActualCashAmount = ParseDecimal(txtActualCash.Text),
            .TransferAmount = ParseDecimal(txtTransferAmount.Text),
            .DestinationAccountID = destinationAccountId,
            .RecipientPassword = txtCurrentPassword.Text,
            .Notes = txtNotes.Text,
            .OpenNextShift = Not (_chkFinalClose.Visible AndAlso _chkFinalClose.Checked)
        }

        If Not req.OpenNextShift Then
            ' The final-close confirmation defaults to No.
            If MessageBox.Show("هيتقفل شيفت الدرج «" & txtCashPoint.Text & "» ومش هيتفتح عليه شيفت جديد." & vbCrLf &
                "بعد كده اعمل خروج، وماتختارش الدرج ده تاني في الدخول (أو وقّفه من الحسابات المالية)." & vbCrLf & vbCrLf &
                "متأكد؟", "قفل نهائي", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                Exit Sub
            End If
        End If

        Dim result = PosShiftHelper.ClosePosShiftAdvanced(cs, req)
        ' When the helper asks about pending invoices, a Yes resubmits the same request with the
        ' warnings ignored; any other answer stops without closing.
        If result.RequiresPendingInvoiceConfirmation Then
            Dim answer As DialogResult = MessageBox.Show(result.Message, "تسليم درج نقطة البيع",
                                                         MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2,
                                                         MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)
            If answer <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

            req.IgnorePendingInvoiceWarnings = True
            result = PosShiftHelper.ClosePosShiftAdvanced(cs, req)
        End If

        If Not result.Success Then
            MessageBox.Show(result.Message, "تسليم درج نقطة البيع", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Focuses the password box so the user can correct it and save again.
            txtCurrentPassword.Focus()
            Exit Sub
        End If

        ' تقفل الأدراج الأجنبية بعد نجاح تسليم الجنيه
        CloseCurrencyDrawers(result.ClosedShiftID, currencyCounts)

        ' Loads the stored summary using the closed shift ID from the result, then fills any blank
        ' names and IDs from the form for printing.
        _currentSummary = PosShiftHelper.GetStoredPosShiftSummary(cs, result.ClosedShiftID)
        If String.IsNullOrWhiteSpace(_currentSummary.RecipientUserID) Then _currentSummary.RecipientUserID = GetSelectedReceiverUserId()
        If String.IsNullOrWhiteSpace(_currentSummary.RecipientUserName) Then _currentSummary.RecipientUserName = GetSelectedReceiverName()
        If String.IsNullOrWhiteSpace(_currentSummary.ClosedByUserID) Then _currentSummary.ClosedByUserID = _currentUserId
        If String.IsNullOrWhiteSpace(_currentSummary.ClosedByUserName) Then _currentSummary.ClosedByUserName = txtCurrentUser.Text.Trim()
        If String.IsNullOrWhiteSpace(_currentSummary.DestinationAccountName) Then _currentSummary.DestinationAccountName = GetSelectedDestinationName()
        _currentSummary.Notes = txtNotes.Text.Trim()
        ' Uses the local time when the stored summary has no closing time.
        If Not _currentSummary.ClosedAt.HasValue Then _currentSummary.ClosedAt = Date.Now

        ' The helper decides whether to print. A print failure only warns and does not undo the
        ' saved close.
        If PosShiftPrintHelper.ResolveShiftClosePrintMode(Me) Then
            Dim printed = PosShiftPrintHelper.PrintPosShiftReceipt(_currentSummary, _currentSummary.RecipientUserName, txtNotes.Text,
                                                                   AppRuntimeSettings.GetShiftClosePrinterName())
            If Not printed Then
                MessageBox.Show("تم حفظ تسليم الشيفت، لكن تعذر الطباعة على الطابعة المحددة.", "طباعة تسليم الدرج", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If

        MessageBox.Show(result.Message, "تسليم درج نقطة البيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' An OK result tells the caller the shift was closed.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' Parses with the current culture and returns 0 for blank or invalid text. Unlike
    ''' ParseCurrencyCell, blank and invalid are not told apart.
    ''' </summary>
    Private Function ParseDecimal(value As String) As Decimal
        Dim parsed As Decimal
        If Decimal.TryParse(If(value, "").Trim(), parsed) Then Return parsed
        Return 0D
    End Function

    Private Function GetSelectedReceiverUserId() As String
        ' With no selection, the closing user is treated as the receiver.
        If cmbReceiverUser.SelectedValue Is Nothing Then Return _currentUserId
        Return cmbReceiverUser.SelectedValue.ToString().Trim()
    End Function

    Private Function GetSelectedReceiverName() As String
        ' Uses the combo text first, then looks up a display name for the selected ID.
        If cmbReceiverUser.Text.Trim() <> "" Then Return cmbReceiverUser.Text.Trim()
        Return PosShiftHelper.GetUserDisplayName(cs, GetSelectedReceiverUserId())
    End Function

    Private Function GetSelectedDestinationName() As String
        ' The blank top row gives an empty name.
        If cmbDestination.Text.Trim() <> "" Then Return cmbDestination.Text.Trim()
        Return ""
    End Function
End Class
