' Records one cash movement between a source and a destination party, lists past movements for a
' date range, and can spread a supplier payment across that supplier's open invoices. Load checks
' the schemas, binds the type lists and applies defaults while _isLoading suppresses the change
' handlers, then lays the form out in code. After that, a change of operation, type or party runs
' through ReloadEntityCombo, UpdateBalanceLabels and RefreshInvoiceAllocation, which keeps the
' balance labels and the allocation panel in step with the selection. Saving validates both
' parties, checks cash access again and collects the invoice allocations into one
' FinanceMovementSaveRequest; on success it resets the editor and reloads the grid. Every edit and
' delete path only shows a message that tells the user to correct a movement by recording a
' reverse one.
Partial Class frmFinanceMovement
    ''' <summary>
    ''' Trimmed user id; a null argument becomes an empty string. It is passed to every cash-access
    ''' filter and stored on each save request.
    ''' </summary>
    Private ReadOnly _currentUserId As String
    ''' <summary>
    ''' Picks the review-mode title, decides whether the direct/indirect radios are locked, and
    ''' decides which report rows ApplyPresetReportFilter keeps.
    ''' </summary>
    Private ReadOnly _preset As FinanceMovementPreset
    ''' <summary>
    ''' When set, the editor and allocation panels stay hidden and RefreshInvoiceAllocation does
    ''' nothing, so the form only lists movements.
    ''' </summary>
    Private ReadOnly _startInReviewMode As Boolean
    ''' <summary>
    ''' Moves the initial "from" date of the report back to a fixed early date instead of today, so
    ''' the first load covers all movements.
    ''' </summary>
    Private ReadOnly _loadAllHistory As Boolean
    ''' <summary>
    ''' Full unfiltered entity table per account combo. FilterAccountCombo,
    ''' RestoreAccountComboSource and the text-match fallback in EnsureValidEntitySelection act only
    ''' while a table is stored here; ReloadEntityCombo removes the entry on every reload.
    ''' </summary>
    Private ReadOnly _entitySources As New Dictionary(Of ComboBox, DataTable)
    ''' <summary>
    ''' Passed as PayrollRequestId with a salary payment. It stays the same across repeated save
    ''' attempts for one movement and is renewed only after a successful save or a cancel, through
    ''' ResetEditorForNewMovement.
    ''' </summary>
    Private _payrollRequestId As Guid = Guid.NewGuid()
    ''' <summary>
    ''' Re-entrancy guard for btnSaveMovement_Click while SaveFinanceMovement runs, so a second
    ''' click cannot start a second save.
    ''' </summary>
    Private _savingMovement As Boolean
    Private _editingMovementId As Integer
    Private _editingMovementDate As Date
    ' True until Load has bound the defaults, so the designer's initial radio check loads nothing.
    Private _isLoading As Boolean = True
    ''' <summary>
    ''' Set while code rebinds or reselects an account combo. The SelectedIndexChanged handlers then
    ''' skip the balance refresh, and the filter and restore routines skip nested runs.
    ''' </summary>
    Private _isFilteringAccountCombo As Boolean
    Private ReadOnly btnExpenseDefinitions As New Button() With {.Text = "تعريف المصروفات"}
    ''' <summary>
    ''' One LedgerPartyLookup per account combo for non-OTHER types. It is replaced on each reload,
    ''' and the previous one is detached first by DetachEntityLookup.
    ''' </summary>
    Private ReadOnly _entityLookups As New Dictionary(Of ComboBox, LedgerPartyLookup)
    ''' <summary>
    ''' Last valid EntityID seen in each account combo. RestoreAccountComboSource falls back to it
    ''' when the typed text matches no row; it is cleared whenever the combo is reloaded.
    ''' </summary>
    Private ReadOnly _lastEntityIds As New Dictionary(Of ComboBox, Integer)
    ''' <summary>
    ''' Supplier balance read for the source side, or Nothing when the source is not a supplier with
    ''' a code. When it has a value, the source label shows the before/after preview instead of the
    ''' helper's balance text.
    ''' </summary>
    Private _fromSupplierBalance As Decimal?
    ''' <summary>
    ''' Same as the source value, for the destination side; the preview subtracts the amount instead
    ''' of adding it.
    ''' </summary>
    Private _toSupplierBalance As Decimal?

    ' ===== توزيع السداد على الفواتير (صرف المورد) =====
    Private ReadOnly pnlAllocation As New Panel() With {.BorderStyle = BorderStyle.FixedSingle, .Visible = False}
    ''' <summary>
    ''' Collapses or expands the allocation panel. When it is unchecked, CollectInvoiceAllocations
    ''' returns an empty list and the payment is saved without invoice splits.
    ''' </summary>
    Private ReadOnly chkAllocate As New CheckBox() With {.Text = "توزيع على الفواتير", .AutoSize = True, .RightToLeft = RightToLeft.Yes}
    Private ReadOnly dgvAllocation As New DataGridView()
    Private ReadOnly btnAutoAllocate As New Button() With {.Text = "توزيع تلقائي"}
    Private ReadOnly lblAllocationRest As New Label() With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleRight}
    ''' <summary>
    ''' Supplier whose invoices are loaded (0 = none). RefreshInvoiceAllocation compares against it
    ''' so that the invoice grid is reloaded only when the chosen supplier really changes.
    ''' </summary>
    Private _allocationSupplierId As Integer
    ''' <summary>
    ''' Stops RefreshInvoiceAllocation from re-entering itself, because unchecking chkAllocate and
    ''' rerunning the layout inside it can raise events that lead back to it.
    ''' </summary>
    Private _refreshingAllocation As Boolean
    ''' <summary>
    ''' Height of the panel with only the checkbox row showing; it is also the top offset of the
    ''' invoice grid when the panel is expanded.
    ''' </summary>
    Private Const AllocationCollapsedHeight As Integer = 34
    ''' <summary>
    ''' Panel height when chkAllocate is checked; PlaceAllocationPanel picks one of the two
    ''' constants from the checkbox state.
    ''' </summary>
    Private Const AllocationExpandedHeight As Integer = 230

    ''' <summary>
    ''' Styling, the allocation panel and the extra expense-definitions button are built here,
    ''' before Load, so Load's layout pass can position them. Data binding waits for Load because
    ''' Load first checks the schemas.
    ''' </summary>
    Public Sub New(Optional ByVal currentUserId As String = "", Optional ByVal preset As FinanceMovementPreset = FinanceMovementPreset.Generic, Optional ByVal startInReviewMode As Boolean = False, Optional ByVal loadAllHistory As Boolean = False)
        _currentUserId = If(currentUserId, "").Trim()
        _preset = preset
        _startInReviewMode = startInReviewMode
        _loadAllHistory = loadAllHistory
        InitializeComponent()
        ' Runs after InitializeComponent because it restyles the designer's grid columns.
        InitializeMovementGridStyle()
        ApplyVisualStyle()
        ' Adds the allocation panel to the form itself, not to pnlEditor, so PlaceAllocationPanel
        ' positions it below the editor in form coordinates.
        InitializeAllocationPanel()
        pnlEditor.Controls.Add(btnExpenseDefinitions)
        ' After the definitions dialog closes, OpenExpenseDefinitions reloads any side whose type
        ' is OTHER.
        AddHandler btnExpenseDefinitions.Click, Sub() OpenExpenseDefinitions()
    End Sub

    ''' <summary>
    ''' Four schema checks come first and each one closes the form if it fails. Defaults are then
    ''' bound with _isLoading set, so the handlers for cmbOperation, the type combos and the radios
    ''' do not trigger reloads or a report query in the middle of setup. The grid is not filled
    ''' here; the footer asks the user to press the load button.
    ''' </summary>
    Private Sub frmFinanceMovement_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Disposed by hand at the end, not in a Using block, so the total timing covers every step
        ' below. An early Return from a failed schema check never reaches the Dispose.
        Dim totalTimer As IDisposable = OpenPerfTrace.StepTimer("FinanceMovement", "=== TOTAL Load")

        ' ===== Schema safety checks =====
        Using pt1 = OpenPerfTrace.StepTimer("FinanceMovement", "schema checks")
            ' Any failed check closes the form and stops Load, so none of the binding below runs
            ' against a missing schema.
            If Not FinanceAccountHelper.EnsureFinanceAccountSchema(ModCS.cs) Then
                Me.Close()
                Return
            End If

            If Not PosShiftHelper.EnsurePosShiftSchema(ModCS.cs) Then
                Me.Close()
                Return
            End If

            If Not FinanceMovementHelper.EnsureFinanceMovementSchema(ModCS.cs) Then
                Me.Close()
                Return
            End If
            If Not EmployeeHelper.EnsureEmployeeSchema(ModCS.cs) Then
                Me.Close()
                Return
            End If
        End Using

        ' Set again even though the field starts True, because ResetEditorForNewMovement uses the
        ' same pattern and the flag has to cover every default assignment below.
        _isLoading = True

        Using pt2 = OpenPerfTrace.StepTimer("FinanceMovement", "type combos + operation")
            Me.ConfigureSearchableAccountCombo(Me.cmbFromAccount)
            Me.ConfigureSearchableAccountCombo(Me.cmbToAccount)
            Me.cmbReason.DropDownStyle = ComboBoxStyle.DropDownList
            Me.BindTypeCombos()
            ' Selecting index 0 raises cmbOperation_SelectedIndexChanged, but _isLoading makes it
            ' return. ApplyPresetDefaults loads the reason list explicitly.
            Me.cmbOperation.SelectedIndex = 0
            Me.dtpDateFrom.Value = If(_loadAllHistory, New Date(2000, 1, 1), Date.Today)
            ' Date.Now and not Today, so the "to" bound includes movements made earlier today up
            ' to this moment.
            Me.dtpDateTo.Value = Date.Now
        End Using

        Using pt3 = OpenPerfTrace.StepTimer("FinanceMovement", "ApplyPresetDefaults (accounts)")
            Me.ApplyPresetDefaults()
        End Using

        Using pt4 = OpenPerfTrace.StepTimer("FinanceMovement", "ConfigureReportModeForPreset")
            Me.ConfigureReportModeForPreset()
        End Using

        ' Cleared before layout and the balance refresh, so later user changes run their handlers
        ' normally.
        _isLoading = False

        Using pt5 = OpenPerfTrace.StepTimer("FinanceMovement", "layout")
            ' ArrangeResponsiveLayout repeats this branch. The direct call makes the editor
            ' visibility correct before the first full arrangement measures the panels.
            If _startInReviewMode Then
                Me.ApplyReviewModeLayout()
            Else
                Me.ApplyStandardLayout()
            End If
            Me.ArrangeResponsiveLayout()
            Me.UpdateEditorActionState()
        End Using

        ' Checked again after the binding, in case the designer grid picked up stray columns; the
        ' grid's DataSource stays empty until LoadMovementGrid.
        Me.EnsureMovementGridColumns()
        Me.dgvMovements.AutoGenerateColumns = False
        Me.lblFooterSummary.Text = "اضغط «عرض الحركات» لعرض حركات الفترة."

        Using pt6 = OpenPerfTrace.StepTimer("FinanceMovement", "UpdateBalanceLabels")
            ' Runs last, after _isLoading is cleared, so both balance labels and the allocation
            ' panel reflect the defaults that were applied.
            Me.UpdateBalanceLabels()
        End Using

        totalTimer.Dispose()
    End Sub

    ''' <summary>
    ''' Column formats are set here and again by ApplyMovementGridColumnLayout after each rebind,
    ''' because replacing the DataSource does not reset these styles but EnsureMovementGridColumns
    ''' may have rebuilt the column set.
    ''' </summary>
    Private Sub InitializeMovementGridStyle()
        Me.EnsureMovementGridColumns()
        Me.dgvMovements.AutoGenerateColumns = False
        Me.dgvMovements.BorderStyle = BorderStyle.None
        Me.dgvMovements.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
        Me.dgvMovements.GridColor = Color.FromArgb(222, 229, 239)
        Me.dgvMovements.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(246, 249, 255)
        Me.dgvMovements.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(38, 105, 181)
        Me.dgvMovements.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        Me.dgvMovements.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me.dgvMovements.ColumnHeadersHeight = 40
        Me.dgvMovements.DefaultCellStyle.BackColor = Color.White
        Me.dgvMovements.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Me.dgvMovements.DefaultCellStyle.Padding = New Padding(4)
        Me.dgvMovements.DefaultCellStyle.SelectionBackColor = Color.FromArgb(224, 236, 252)
        Me.dgvMovements.DefaultCellStyle.SelectionForeColor = Color.Black
        Me.dgvMovements.RowTemplate.Height = 32
        ' 12-hour clock with an AM/PM designator; the footer summary uses the same pattern for the
        ' date range.
        Me.dgvMovements.Columns(Me.colMovementDate.Name).DefaultCellStyle.Format = "yyyy/MM/dd hh:mm:ss tt"
        Me.dgvMovements.Columns(Me.colAmount.Name).DefaultCellStyle.Format = "N2"
        Me.dgvMovements.Columns(Me.colAmount.Name).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me.ApplyMovementGridColumnLayout()
    End Sub

    ''' <summary>
    ''' Keeps dgvMovements to exactly the eight designer columns, matched by name without case. Any
    ''' other column, such as one generated from a data source, is removed. A designer column that
    ''' is no longer in the grid is added back unless a column with its name exists or it belongs to
    ''' another grid.
    ''' </summary>
    Private Sub EnsureMovementGridColumns()
        If Me.dgvMovements Is Nothing Then
            Return
        End If

        Dim movementColumns = New DataGridViewColumn() {
            Me.colMovementDate,
            Me.colOperationName,
            Me.colReason,
            Me.colFromName,
            Me.colToName,
            Me.colAmount,
            Me.colUserName,
            Me.colNotes
        }
        ' Case-insensitive so that a column whose name differs only in case counts as the same
        ' column and is not deleted.
        Dim movementColumnNames As New HashSet(Of String)(movementColumns.Select(Function(column) column.Name), StringComparer.OrdinalIgnoreCase)

        Me.dgvMovements.AutoGenerateColumns = False

        ' Walks backwards so that RemoveAt does not shift the indexes still to be visited.
        For index = Me.dgvMovements.Columns.Count - 1 To 0 Step -1
            Dim existingColumn = Me.dgvMovements.Columns(index)
            If Not movementColumnNames.Contains(existingColumn.Name) Then
                Me.dgvMovements.Columns.RemoveAt(index)
            End If
        Next

        For Each movementColumn In movementColumns
            If movementColumn Is Nothing Then
                Continue For
            End If

            ' A column can sit in only one DataGridView; a column that another grid owns is left
            ' alone instead of being added and failing.
            Dim ownerGrid = movementColumn.DataGridView
            If ownerGrid Is Me.dgvMovements Then
                Continue For
            End If

            ' Skips adding when a column with the same name is already present, which avoids
            ' duplicates.
            If Me.dgvMovements.Columns.Cast(Of DataGridViewColumn)().Any(Function(existingColumn) String.Equals(existingColumn.Name, movementColumn.Name, StringComparison.OrdinalIgnoreCase)) Then
                Continue For
            End If

            If ownerGrid Is Nothing Then
                Me.dgvMovements.Columns.Add(movementColumn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fonts come from CreateUiFont, which prefers Tajawal and falls back to Tahoma. Captions are
    ''' centred and the balance labels are right-aligned to suit the right-to-left form. Buttons get
    ''' a bold font and a hand cursor.
    ''' </summary>
    Private Sub ApplyVisualStyle()
        Dim baseFont As Font = Me.CreateUiFont(10.5F, FontStyle.Regular)
        Dim boldFont As Font = Me.CreateUiFont(10.5F, FontStyle.Bold)
        Dim labelFont As Font = Me.CreateUiFont(10.0F, FontStyle.Bold)
        Dim titleFont As Font = Me.CreateUiFont(12.0F, FontStyle.Bold)
        Dim summaryFont As Font = Me.CreateUiFont(10.0F, FontStyle.Bold)

        Me.Font = baseFont
        Me.lblTitle.Font = titleFont
        Me.lblFooterSummary.Font = Me.CreateUiFont(10.0F, FontStyle.Regular)
        Me.lblSourceBalance.Font = summaryFont
        Me.lblDestinationBalance.Font = summaryFont
        Me.lblSourceBalance.TextAlign = ContentAlignment.MiddleRight
        Me.lblDestinationBalance.TextAlign = ContentAlignment.MiddleRight
        Me.txtNotes.Font = baseFont
        Me.nudAmount.Font = Me.CreateUiFont(11.0F, FontStyle.Bold)

        For Each label In {
            Me.lblOperationCaption,
            Me.lblFromTypeCaption,
            Me.lblFromAccountCaption,
            Me.lblToTypeCaption,
            Me.lblToAccountCaption,
            Me.lblReasonCaption,
            Me.lblAmountCaption,
            Me.lblNotesCaption,
            Me.lblDateFromCaption,
            Me.lblDateToCaption
        }
            label.Font = labelFont
            label.TextAlign = ContentAlignment.MiddleCenter
        Next

        For Each comboBox In {
            Me.cmbOperation,
            Me.cmbFromType,
            Me.cmbFromAccount,
            Me.cmbToType,
            Me.cmbToAccount,
            Me.cmbReason
        }
            comboBox.Font = baseFont
            comboBox.IntegralHeight = False
            comboBox.DropDownHeight = 280
        Next

        For Each button In {
            Me.btnSaveMovement,
            Me.btnDeleteMovement,
            Me.btnCancelEdit,
            Me.btnLoadMovements,
            Me.btnRepairLegacy,
            Me.btnEditSelected,
            Me.btnDeleteSelected
        }
            button.Font = boldFont
            button.Cursor = Cursors.Hand
        Next

        For Each radioButton In {Me.rdoDirect, Me.rdoIndirect}
            radioButton.Font = labelFont
        Next

        Me.dtpDateFrom.Font = baseFont
        Me.dtpDateTo.Font = baseFont
        Me.dtpDateFrom.RightToLeftLayout = True
        Me.dtpDateTo.RightToLeftLayout = True

        Me.pnlHeader.Padding = New Padding(18, 12, 18, 12)
        Me.pnlEditor.BackColor = Color.White
        Me.pnlFilters.BackColor = Color.White
        Me.pnlFilters.BorderStyle = BorderStyle.FixedSingle
        Me.pnlFooter.BackColor = Color.FromArgb(241, 245, 251)
        Me.dgvMovements.DefaultCellStyle.Font = baseFont
        Me.dgvMovements.ColumnHeadersDefaultCellStyle.Font = boldFont
        Me.dgvMovements.RowTemplate.DefaultCellStyle.Font = baseFont
    End Sub

    ''' <summary>
    ''' Enumerates the installed font families on every call, and ApplyVisualStyle calls it six
    ''' times. Returns Tajawal at the given size and style when installed; otherwise Tahoma.
    ''' </summary>
    Private Function CreateUiFont(ByVal size As Single, ByVal style As FontStyle) As Font
        Dim installedFonts As New System.Drawing.Text.InstalledFontCollection()

        For Each fontFamily In installedFonts.Families
            If String.Equals(fontFamily.Name, "Tajawal", StringComparison.OrdinalIgnoreCase) Then
                Return New Font("Tajawal", size, style, GraphicsUnit.Point)
            End If
        Next

        Return New Font("Tahoma", size, style, GraphicsUnit.Point)
    End Function

    ''' <summary>
    ''' Sets relative fill weights that add up to 120. For example, the notes column at 20 takes one
    ''' sixth of the fill width. Auto-size is switched off during the changes and restored in
    ''' Finally even if one of the calls throws.
    ''' </summary>
    Private Sub ApplyMovementGridColumnLayout()
        ' Saved because setting FillWeight under Fill mode can trigger a relayout after each
        ' column; the mode is put back unchanged afterwards.
        Dim previousAutoSizeMode = Me.dgvMovements.AutoSizeColumnsMode
        Me.dgvMovements.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        Try
            Me.ConfigureMovementGridColumn(Me.colMovementDate.Name, 16.0F, DataGridViewContentAlignment.MiddleCenter)
            Me.ConfigureMovementGridColumn(Me.colOperationName.Name, 10.0F, DataGridViewContentAlignment.MiddleCenter)
            Me.ConfigureMovementGridColumn(Me.colReason.Name, 18.0F, DataGridViewContentAlignment.MiddleRight)
            Me.ConfigureMovementGridColumn(Me.colFromName.Name, 16.0F, DataGridViewContentAlignment.MiddleRight)
            Me.ConfigureMovementGridColumn(Me.colToName.Name, 16.0F, DataGridViewContentAlignment.MiddleRight)
            Me.ConfigureMovementGridColumn(Me.colAmount.Name, 11.0F, DataGridViewContentAlignment.MiddleCenter, "N2")
            Me.ConfigureMovementGridColumn(Me.colUserName.Name, 13.0F, DataGridViewContentAlignment.MiddleCenter)
            Me.ConfigureMovementGridColumn(Me.colNotes.Name, 20.0F, DataGridViewContentAlignment.MiddleRight)
        Finally
            Me.dgvMovements.AutoSizeColumnsMode = previousAutoSizeMode
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when the grid has no column with this name. An empty formatText leaves the
    ''' existing format as it is instead of clearing it.
    ''' </summary>
    Private Sub ConfigureMovementGridColumn(ByVal columnName As String, ByVal fillWeight As Single, ByVal alignment As DataGridViewContentAlignment, Optional ByVal formatText As String = "")
        If Not Me.dgvMovements.Columns.Contains(columnName) Then
            Return
        End If

        Dim targetColumn As DataGridViewColumn = Me.dgvMovements.Columns(columnName)
        targetColumn.FillWeight = fillWeight
        targetColumn.DefaultCellStyle.Alignment = alignment

        If formatText <> "" Then
            targetColumn.DefaultCellStyle.Format = formatText
        End If
    End Sub

    ''' <summary>
    ''' Turns the account combo into a pick-only list with autocomplete off. The TextUpdate-based
    ''' filtering and the free-text branches elsewhere check the drop-down style before they set or
    ''' select text.
    ''' </summary>
    Private Sub ConfigureSearchableAccountCombo(ByVal target As ComboBox)
        If target Is Nothing Then
            Return
        End If

        target.DropDownStyle = ComboBoxStyle.DropDownList
        target.AutoCompleteMode = AutoCompleteMode.None
        target.AutoCompleteSource = AutoCompleteSource.None
    End Sub

    ''' <summary>
    ''' Both combos are filled from one helper call. The destination gets a copy because two combos
    ''' bound to the same DataTable would share the currency position, and changing one side would
    ''' move the other.
    ''' </summary>
    Private Sub BindTypeCombos()
        Dim fromTable As DataTable = FinanceMovementHelper.GetFinanceMovementTypeOptions()
        Dim toTable As DataTable = fromTable.Copy()

        Me.cmbFromType.DataSource = fromTable
        Me.cmbFromType.DisplayMember = "DisplayText"
        Me.cmbFromType.ValueMember = "TypeKey"

        Me.cmbToType.DataSource = toTable
        Me.cmbToType.DisplayMember = "DisplayText"
        Me.cmbToType.ValueMember = "TypeKey"
    End Sub

    ''' <summary>
    ''' An active POS point wins; otherwise the configured default safe id is used. The result is 0
    ''' or less when neither is set.
    ''' </summary>
    Private Function GetDefaultCashAccountId() As Integer
        If FinanceRuntimeContext.CurrentPosPointId > 0 Then
            Return FinanceRuntimeContext.CurrentPosPointId
        End If

        Return AppRuntimeSettings.GetDefaultSafeId()
    End Function

    ''' <summary>
    ''' Mirrors GetDefaultCashAccountId, so the default type key always matches the account that
    ''' function returns.
    ''' </summary>
    Private Function GetDefaultCashTypeKey() As String
        If FinanceRuntimeContext.CurrentPosPointId > 0 Then
            Return "POS_POINT"
        End If

        Return "SAFE"
    End Function

    ''' <summary>
    ''' Resets the editor to a disbursement from the configured cash account to a supplier. The
    ''' reasons are loaded for the operation first, then both sides are bound, and the reason is
    ''' forced by ApplyOperatingExpenseReason last, because that rule depends on both selected
    ''' types.
    ''' </summary>
    Private Sub ApplyPresetDefaults()
        Me.Text = "صرف وتوريد نقدية"
        Me.lblTitle.Text = "صرف وتوريد نقدية"
        Me.cmbOperation.Text = "صرف"
        ' Must run after cmbOperation.Text is set, since the reason list depends on the operation
        ' name.
        Me.LoadReasonOptions()
        Me.SetTypeSelection(Me.cmbToType, "SUPPLIER")
        Me.ApplyConfiguredSourceAccount()
        ' Passes 0 and an empty text, so the destination falls back to the first supplier row when
        ' there is one.
        Me.ReloadEntityCombo(Me.cmbToType, Me.cmbToAccount, 0, "")
        ' Clears the reason; the ApplyOperatingExpenseReason call that follows re-selects a forced
        ' reason for the supplier-payment case.
        Me.cmbReason.Text = ""
        Me.ApplyOperatingExpenseReason()

        If _startInReviewMode Then
            Me.lblTitle.Text = Me.GetReviewModeTitle()
            Me.Text = Me.lblTitle.Text
        End If
    End Sub

    ''' <summary>
    ''' Picks the source side from the company's default movement account, or else the current POS
    ''' point or the default safe. The account is kept only when exactly one row with that AccountID
    ''' appears in the user's cash-accessible list. If it is not found, or the lookup throws, the
    ''' type falls back to GetDefaultCashTypeKey and the account combo is left empty.
    ''' </summary>
    Private Sub ApplyConfiguredSourceAccount()
        Dim sourceTypeKey As String = Me.GetDefaultCashTypeKey()
        Dim sourceAccountId As Integer = 0

        Try
            Dim defaultAccountId As Integer = CompanySettingsHelper.GetDefaultFinanceMovementAccountId(ModCS.cs)
            ' Filtered by the current user's cash access, so a default account the user may not
            ' use is treated as not found.
            Dim availableAccounts As DataTable = EmployeeHelper.FilterFinanceAccountsByCashAccess(FinanceAccountHelper.GetFinanceAccountsForCombo(ModCS.cs), ModCS.cs, _currentUserId)
            ' For example, with no company default (0) and an active POS point of 7, the target is
            ' 7 and the type key becomes POS_POINT if row 7 has that account type.
            Dim targetAccountId As Integer = If(defaultAccountId > 0, defaultAccountId, Me.GetDefaultCashAccountId())
            ' Builds the filter from an Integer, so the expression is always a numeric comparison.
            Dim accountRows() As DataRow = availableAccounts.Select("AccountID = " & targetAccountId.ToString())

            ' An AccountType outside the four cases leaves sourceTypeKey at its default but still
            ' keeps the account id.
            If accountRows.Length = 1 Then
                Select Case CType(Convert.ToInt32(accountRows(0)("AccountType")), FinanceAccountType)
                    Case FinanceAccountType.Safe
                        sourceTypeKey = "SAFE"
                    Case FinanceAccountType.PosPoint
                        sourceTypeKey = "POS_POINT"
                    Case FinanceAccountType.Bank
                        sourceTypeKey = "BANK"
                    Case FinanceAccountType.EWallet
                        sourceTypeKey = "EWALLET"
                End Select
                sourceAccountId = targetAccountId
            End If
        Catch ex As Exception
            MessageBox.Show("تعذر تحميل النقطة المالية الافتراضية: " & ex.Message, "الصرف والتوريد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        Me.SetTypeSelection(Me.cmbFromType, sourceTypeKey)
        Me.ReloadEntityCombo(Me.cmbFromType, Me.cmbFromAccount, sourceAccountId, "")
        ' ReloadEntityCombo selects the first row when the preferred id is 0, so the selection is
        ' cleared here to make the user choose a source explicitly.
        If sourceAccountId <= 0 Then
            Me.cmbFromAccount.SelectedIndex = -1
            Me.cmbFromAccount.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Generic and any other preset share the general list title.
    ''' </summary>
    Private Function GetReviewModeTitle() As String
        Select Case _preset
            Case FinanceMovementPreset.SupplierPayment
                Return "قائمة سداد الموردين"
            Case FinanceMovementPreset.CustomerReceipt
                Return "قائمة تحصيل العملاء"
            Case FinanceMovementPreset.GeneralExpense
                Return "قائمة المصروفات العامة"
            Case Else
                Return "قائمة الحركات المالية"
        End Select
    End Function

    ''' <summary>
    ''' The general-expense preset forces the direct report and disables the indirect radio. Other
    ''' presets default to indirect with both radios enabled. ApplyReviewModeLayout enables both
    ''' radios again in review mode.
    ''' </summary>
    Private Sub ConfigureReportModeForPreset()
        Select Case _preset
            Case FinanceMovementPreset.GeneralExpense
                Me.rdoDirect.Checked = True
                Me.rdoIndirect.Checked = False
                Me.rdoDirect.Enabled = True
                Me.rdoIndirect.Enabled = False
            Case Else
                Me.rdoDirect.Checked = False
                Me.rdoIndirect.Checked = True
                Me.rdoDirect.Enabled = True
                Me.rdoIndirect.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Hides the editor and allocation panels and moves the filters up under the header, then
    ''' resizes the grid to the space below.
    ''' </summary>
    Private Sub ApplyReviewModeLayout()
        Me.pnlEditor.Visible = False
        Me.pnlAllocation.Visible = False
        Me.rdoDirect.Enabled = True
        Me.rdoIndirect.Enabled = True

        Me.pnlFilters.Top = Me.pnlHeader.Bottom + 8
        Me.UpdateMovementGridBounds()
    End Sub

    ''' <summary>
    ''' The filters sit 8 pixels below the lower of the editor and the visible allocation panel,
    ''' because PlaceAllocationPanel returns whichever bottom applies.
    ''' </summary>
    Private Sub ApplyStandardLayout()
        Me.pnlEditor.Visible = True
        Me.pnlFilters.Top = Me.PlaceAllocationPanel(Me.pnlEditor.Left, Me.pnlEditor.Width) + 8
        Me.UpdateMovementGridBounds()
    End Sub

    ''' <summary>
    ''' The grid fills the space between the filters and the footer but is never narrower than 960
    ''' or shorter than 220 pixels. For example, a 1200-wide client gives a width of 1176, while an
    ''' 800-wide client still gives 960 and overflows.
    ''' </summary>
    Private Sub UpdateMovementGridBounds()
        Dim leftValue As Integer = 12
        Dim widthValue As Integer = Math.Max(960, Me.ClientSize.Width - 24)
        Dim topValue As Integer = Me.pnlFilters.Bottom + 8
        Dim heightValue As Integer = Math.Max(220, Me.pnlFooter.Top - topValue - 8)

        Me.dgvMovements.SetBounds(leftValue, topValue, widthValue, heightValue)
    End Sub

    ''' <summary>
    ''' Stretches the editor, filters and footer to the client width with 12-pixel margins and a 960
    ''' minimum. The footer stays at least 220 pixels below the filters, so the grid always has
    ''' room.
    ''' </summary>
    Private Sub NormalizeMainPanelBounds()
        Dim contentLeft As Integer = 12
        Dim contentWidth As Integer = Math.Max(960, Me.ClientSize.Width - 24)
        Me.pnlEditor.SetBounds(contentLeft, Me.pnlEditor.Top, contentWidth, Me.pnlEditor.Height)
        Me.pnlFilters.SetBounds(contentLeft, Me.pnlFilters.Top, contentWidth, Me.pnlFilters.Height)
        ' For example, filters ending at 300 put the footer at y 520 or lower, even when the
        ' window is shorter than that.
        Dim footerTopMin = Me.pnlFilters.Bottom + 220
        Me.pnlFooter.SetBounds(
            contentLeft,
            Math.Max(footerTopMin, Me.ClientSize.Height - Me.pnlFooter.Height - 12),
            contentWidth,
            Me.pnlFooter.Height
        )
    End Sub

    ''' <summary>
    ''' Skipped while minimized or at zero width, because the sizes would be meaningless. The panels
    ''' are normalized twice: once before the editor layout, which reads pnlEditor's width, and
    ''' again after the mode layout moves pnlFilters, because the footer minimum depends on the
    ''' filters' new bottom.
    ''' </summary>
    Private Sub ArrangeResponsiveLayout()
        If Me.ClientSize.Width <= 0 OrElse Me.WindowState = FormWindowState.Minimized Then
            Return
        End If

        Me.NormalizeMainPanelBounds()
        Me.ArrangeEditorLayout()

        If _startInReviewMode Then
            Me.ApplyReviewModeLayout()
        Else
            Me.ApplyStandardLayout()
        End If

        Me.NormalizeMainPanelBounds()
        Me.ArrangeFilterLayout()
        Me.UpdateMovementGridBounds()
    End Sub

    ''' <summary>
    ''' Positions the editor controls from right to left to suit the right-to-left form. The balance
    ''' labels take the left column, and the account and reason combos stretch between that column
    ''' and their captions. All positions derive from the editor's client width.
    ''' </summary>
    Private Sub ArrangeEditorLayout()
        Dim groupWidth As Integer = Me.pnlEditor.ClientSize.Width
        If groupWidth <= 0 Then
            Return
        End If

        ' One quarter of the width, kept between 240 and 320. For example, 1200 gives 300, 800
        ' gives 240 and 2000 gives 320.
        Dim balanceWidth As Integer = Math.Max(240, Math.Min(320, groupWidth \ 4))
        Dim balanceLeft As Integer = 18
        Dim balanceGap As Integer = 16
        Dim operationRight As Integer = groupWidth - 28

        Me.PlaceLabelAndField(Me.lblOperationCaption, Me.cmbOperation, operationRight, 20, 96, 180, 12)
        operationRight = Me.cmbOperation.Left - 18
        Me.PlaceLabelAndField(Me.lblFromTypeCaption, Me.cmbFromType, operationRight, 20, 96, 180, 12)
        Me.lblFromAccountCaption.SetBounds(Me.cmbFromType.Left - 18 - 96, 20, 96, 28)
        ' Starts just right of the balance column and extends to 12 pixels before its caption, but
        ' is never narrower than 230 pixels.
        Me.cmbFromAccount.SetBounds(balanceLeft + balanceWidth + balanceGap, 19, Math.Max(230, Me.lblFromAccountCaption.Left - 12 - (balanceLeft + balanceWidth + balanceGap)), 29)
        Me.cmbFromAccount.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lblSourceBalance.SetBounds(balanceLeft, 20, balanceWidth, 48)
        Me.lblSourceBalance.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        Me.lblToTypeCaption.SetBounds(Me.lblFromTypeCaption.Left, 63, 96, 28)
        Me.cmbToType.SetBounds(Me.cmbFromType.Left, 63, 180, 29)
        Me.lblToAccountCaption.SetBounds(Me.lblFromAccountCaption.Left, 63, 96, 28)
        Me.cmbToAccount.SetBounds(balanceLeft + balanceWidth + balanceGap, 62, Math.Max(230, Me.lblToAccountCaption.Left - 12 - (balanceLeft + balanceWidth + balanceGap)), 29)
        Me.cmbToAccount.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lblDestinationBalance.SetBounds(balanceLeft, 63, balanceWidth, 48)
        Me.lblDestinationBalance.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        Me.btnExpenseDefinitions.SetBounds(18, 121, balanceWidth, 32)
        Me.PlaceLabelAndField(Me.lblAmountCaption, Me.nudAmount, groupWidth - 28, 121, 96, 180, 12)
        ' The reason caption sits one caption width left of the amount field, so the reason combo
        ' fills the rest of the row.
        Dim reasonRight As Integer = Me.nudAmount.Left - 18 - 96
        Me.lblReasonCaption.SetBounds(reasonRight, 121, 96, 28)
        Me.cmbReason.SetBounds(balanceLeft + balanceWidth + balanceGap, 124, Math.Max(240, Me.lblReasonCaption.Left - 12 - (balanceLeft + balanceWidth + balanceGap)), 29)
        Me.cmbReason.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.btnSaveMovement.SetBounds(groupWidth - 28 - 180, 160, 180, 38)
        Me.btnSaveMovement.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Me.btnDeleteMovement.SetBounds(Me.btnSaveMovement.Left, 204, 86, 34)
        Me.btnDeleteMovement.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Me.btnCancelEdit.SetBounds(Me.btnSaveMovement.Right - 86, 204, 86, 34)
        Me.btnCancelEdit.Anchor = AnchorStyles.Top Or AnchorStyles.Right

        Me.lblNotesCaption.SetBounds(Me.btnSaveMovement.Left - 18 - 96, 160, 96, 28)
        Me.txtNotes.SetBounds(32, 160, Math.Max(320, Me.lblNotesCaption.Left - 12 - 32), 90)
        Me.txtNotes.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
    End Sub

    ''' <summary>
    ''' Puts a 28-pixel-high label against groupRight and the field to its left, separated by gap.
    ''' The field keeps its own height.
    ''' </summary>
    Private Sub PlaceLabelAndField(ByVal targetLabel As Label,
                                   ByVal targetField As Control,
                                   ByVal groupRight As Integer,
                                   ByVal topValue As Integer,
                                   ByVal labelWidth As Integer,
                                   ByVal fieldWidth As Integer,
                                   ByVal gap As Integer)
        targetLabel.SetBounds(groupRight - labelWidth, topValue, labelWidth, 28)
        ' Combo boxes are moved down 3 pixels so that their text lines up with the caption.
        targetField.SetBounds(targetLabel.Left - gap - fieldWidth, topValue + If(TypeOf targetField Is ComboBox, 3, 0), fieldWidth, targetField.Height)
    End Sub

    ''' <summary>
    ''' The left edge holds the edit and delete buttons and the report-mode radios. From the right
    ''' edge come the load button, the repair button, and then the two date pickers with their
    ''' captions, each placed left of the previous one.
    ''' </summary>
    Private Sub ArrangeFilterLayout()
        Dim rightEdge As Integer = Me.pnlFilters.ClientSize.Width
        If rightEdge <= 0 Then
            Return
        End If

        Dim availableWidth As Integer = rightEdge - 12
        Dim leftMargin As Integer = 12

        Dim directSize As Size = Me.rdoDirect.PreferredSize
        Dim indirectSize As Size = Me.rdoIndirect.PreferredSize

        Me.btnDeleteSelected.SetBounds(leftMargin, 10, 72, 34)
        Me.btnEditSelected.SetBounds(Me.btnDeleteSelected.Right + 6, 10, 72, 34)
        Me.rdoDirect.SetBounds(Me.btnEditSelected.Right + 16, 14, directSize.Width, directSize.Height)
        Me.rdoIndirect.SetBounds(Me.rdoDirect.Right + 18, 14, indirectSize.Width, indirectSize.Height)

        Me.btnLoadMovements.SetBounds(availableWidth - 162, 10, 162, 34)
        availableWidth = Me.btnLoadMovements.Left - 8

        Me.btnRepairLegacy.SetBounds(availableWidth - 162, 10, 162, 34)
        availableWidth = Me.btnRepairLegacy.Left - 18

        Me.lblDateFromCaption.SetBounds(availableWidth - 42, 11, 42, 28)
        Me.dtpDateFrom.SetBounds(Me.lblDateFromCaption.Left - 185 - 6, 12, 185, 28)
        Me.lblDateToCaption.SetBounds(Me.dtpDateFrom.Left - 46, 11, 40, 28)
        Me.dtpDateTo.SetBounds(Me.lblDateToCaption.Left - 185 - 6, 12, 185, 28)
    End Sub

    ''' <summary>
    ''' Each resize runs the full layout, including a possible query-free repositioning of the
    ''' allocation panel.
    ''' </summary>
    Private Sub frmFinanceMovement_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Me.ArrangeResponsiveLayout()
    End Sub

    ''' <summary>
    ''' Always shows the save caption and hides the edit, delete and cancel buttons whatever the
    ''' grid selection, because movements cannot be changed directly.
    ''' </summary>
    Private Sub UpdateEditorActionState()
        Me.btnSaveMovement.Text = "حفظ الحركة"
        Me.btnDeleteMovement.Visible = False
        Me.btnCancelEdit.Visible = False
        Me.btnEditSelected.Visible = False
        Me.btnDeleteSelected.Visible = False
        Me.btnEditSelected.Enabled = False
        Me.btnDeleteSelected.Enabled = False
    End Sub

    ''' <summary>
    ''' Starts a fresh movement. It gets a new payroll request id, clears the allocation, reapplies
    ''' the preset defaults under _isLoading, zeroes the amount and notes, and then redoes the
    ''' layout, balances and buttons.
    ''' </summary>
    Private Sub ResetEditorForNewMovement()
        ' A new id here means the next salary payment is not sent with the id of the one just
        ' saved.
        Me._payrollRequestId = Guid.NewGuid()
        Me.ResetInvoiceAllocation()
        Me._editingMovementId = 0
        Me._editingMovementDate = Date.Now
        ' Suppresses the handlers while the defaults rebind the combos; ApplyPresetDefaults
        ' reloads both sides itself.
        Me._isLoading = True
        Me.ApplyPresetDefaults()
        Me.ConfigureReportModeForPreset()
        Me._isLoading = False
        Me.nudAmount.Value = 0D
        Me.txtNotes.Clear()

        If Me._startInReviewMode Then
            Me.ApplyReviewModeLayout()
        Else
            Me.ApplyStandardLayout()
        End If

        Me.ArrangeResponsiveLayout()
        Me.UpdateBalanceLabels()
        Me.UpdateEditorActionState()
    End Sub

    ''' <summary>
    ''' Returns 0 for Nothing, zero or a negative value; otherwise the value itself.
    ''' </summary>
    Private Function GetNormalizedEntityId(ByVal value As Integer?) As Integer
        If value.HasValue AndAlso value.Value > 0 Then
            Return value.Value
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Selects the item whose value equals typeKey. If that leaves nothing selected and the list
    ''' has items, the first item is selected so that the combo is never left empty.
    ''' </summary>
    Private Sub SetTypeSelection(ByVal target As ComboBox, ByVal typeKey As String)
        If target Is Nothing Then
            Return
        End If

        target.SelectedValue = typeKey
        If target.SelectedIndex < 0 AndAlso target.Items.Count > 0 Then
            target.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Refills the reason list for the current operation. The previously typed reason is kept only
    ''' when the new list contains it; otherwise the first reason is selected. Forced reasons are
    ''' applied last.
    ''' </summary>
    Private Sub LoadReasonOptions()
        ' Read before Items.Clear, which empties the displayed text.
        Dim preservedText As String = If(Me.cmbReason.Text, "").Trim()

        Me.cmbReason.Items.Clear()
        Me.cmbReason.Items.AddRange(Array.ConvertAll(FinanceMovementHelper.GetFinanceMovementReasonOptions(Me.cmbOperation.Text), Function(item) CObj(item)))

        ' A reason from the other operation's list is dropped instead of being carried over.
        If preservedText <> "" AndAlso Not Me.cmbReason.Items.Contains(preservedText) Then
            preservedText = ""
        End If

        If preservedText <> "" Then
            Me.cmbReason.Text = preservedText
        ElseIf Me.cmbReason.Items.Count > 0 Then
            Me.cmbReason.SelectedIndex = 0
        End If

        ' A forced reason replaces whatever was selected above and may add itself to the list.
        Me.ApplyOperatingExpenseReason()
    End Sub

    ''' <summary>
    ''' Forces the reason for certain combinations and locks the combo while one applies. OTHER on
    ''' either side wins first, for example an OTHER source with a supplier destination still gets
    ''' "أخرى". Then a disbursement to a supplier, or a receipt from a customer or an employee, each
    ''' gets its fixed reason. Any other combination unlocks the combo and keeps the user's choice.
    ''' </summary>
    Private Sub ApplyOperatingExpenseReason()
        Dim fromTypeKey As String = Me.NormalizeType(Me.GetSelectedTypeKey(Me.cmbFromType))
        Dim toTypeKey As String = Me.NormalizeType(Me.GetSelectedTypeKey(Me.cmbToType))
        Dim operationName As String = If(Me.cmbOperation.Text, "").Trim()
        Dim reasonText As String = ""

        If fromTypeKey = "OTHER" OrElse toTypeKey = "OTHER" Then
            reasonText = "أخرى"
        ElseIf operationName = "صرف" AndAlso toTypeKey = "SUPPLIER" Then
            reasonText = "دفعة مورد"
        ElseIf operationName = "توريد" AndAlso fromTypeKey = "CUSTOMER" Then
            reasonText = "دفعة عميل"
        ElseIf operationName = "توريد" AndAlso fromTypeKey = "EMPLOYEE" Then
            reasonText = "دفعة موظف"
        End If

        ' Enabled only when no reason is forced, so the user cannot change a forced one.
        Me.cmbReason.Enabled = (reasonText = "")
        If reasonText <> "" Then
            ' The forced reason may be missing from the helper's list for this operation, so it is
            ' added before it is selected.
            If Not Me.cmbReason.Items.Contains(reasonText) Then
                Me.cmbReason.Items.Add(reasonText)
            End If

            Me.cmbReason.SelectedItem = reasonText
        End If
    End Sub

    ''' <summary>
    ''' The amount caption changes only for the exact salary reason text after trimming.
    ''' </summary>
    Private Sub cmbReason_TextChanged(sender As Object, e As EventArgs) Handles cmbReason.TextChanged
        Me.lblAmountCaption.Text = If(Me.cmbReason.Text.Trim() = "صرف مرتب", "المستحق:", "المبلغ:")
    End Sub

    ''' <summary>
    ''' A new operation changes both the reason list and whether the supplier allocation applies.
    ''' </summary>
    Private Sub cmbOperation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOperation.SelectedIndexChanged
        If Me._isLoading Then
            Return
        End If

        Me.LoadReasonOptions()
        Me.RefreshInvoiceAllocation()
    End Sub

    ''' <summary>
    ''' A new source type clears the chosen party (preferred id 0) and refreshes the forced reason
    ''' and the balances.
    ''' </summary>
    Private Sub cmbFromType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFromType.SelectedIndexChanged
        If Me._isLoading Then
            Return
        End If

        Me.ReloadEntityCombo(Me.cmbFromType, Me.cmbFromAccount, 0, "")
        Me.ApplyOperatingExpenseReason()
        Me.UpdateBalanceLabels()
    End Sub

    Private Sub cmbToType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbToType.SelectedIndexChanged
        If Me._isLoading Then
            Return
        End If

        Me.ReloadEntityCombo(Me.cmbToType, Me.cmbToAccount, 0, "")
        Me.ApplyOperatingExpenseReason()
        Me.UpdateBalanceLabels()
    End Sub

    ''' <summary>
    ''' Rebinds an account combo for the type chosen in typeCombo. OTHER lists expense names as
    ''' plain strings. Every other type gets a fresh lookup over the cash-access-filtered entity
    ''' table. The selection preference is the row with preferredId, then an exact text match on
    ''' preferredText, then the first row.
    ''' </summary>
    Private Sub ReloadEntityCombo(ByVal typeCombo As ComboBox, ByVal accountCombo As ComboBox, ByVal preferredId As Integer, ByVal preferredText As String)
        If typeCombo Is Nothing OrElse accountCombo Is Nothing Then
            Return
        End If

        Dim selectedTypeKey As String = Me.GetSelectedTypeKey(typeCombo)
        ' The remembered id belongs to the old list, so it is dropped before the combo is rebound.
        Me._lastEntityIds.Remove(accountCombo)
        Me.DetachEntityLookup(accountCombo)

        ' OTHER items are plain strings, not DataRowView, so they are handled apart;
        ' GetSelectedEntityInfo later reads their text as both name and code.
        If Me.NormalizeType(selectedTypeKey) = "OTHER" Then
            Me._entitySources.Remove(accountCombo)
            accountCombo.DataSource = Nothing
            accountCombo.Items.Clear()
            accountCombo.DropDownStyle = ComboBoxStyle.DropDownList
            Try
                Me.BindOperatingExpenseCombo(accountCombo, OperatingExpenseHelper.GetOperatingExpenses(ModCS.cs), preferredText)
            Catch ex As Exception
                ' A loading failure leaves the combo empty, so validation on save then rejects the
                ' selection.
                MessageBox.Show("تعذر تحميل بنود المصروفات." & vbCrLf & ex.Message, "مصروفات تشغيل", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            Dim sourceTable As DataTable = FinanceMovementHelper.GetFinanceMovementEntities(ModCS.cs, selectedTypeKey)
            ' For cash types, only entities the current user may use remain in the list.
            sourceTable = EmployeeHelper.FilterFinanceEntitiesByCashAccess(sourceTable, ModCS.cs, Me._currentUserId, selectedTypeKey)
            Me._entitySources.Remove(accountCombo)
            ' Set for the lookup's construction and the row selection, so the SelectedIndexChanged
            ' handlers skip the balance refresh that would otherwise run with a half-built list.
            Me._isFilteringAccountCombo = True
            Try
                Dim lookup = New LedgerPartyLookup(Me, accountCombo, Nothing, sourceTable, "EntityID", "DisplayText")
                Me._entityLookups(accountCombo) = lookup

                Dim preferredRow As DataRow = Nothing
                If preferredId > 0 Then
                    ' Converts each EntityID, so a row with a null id would throw inside this
                    ' search.
                    preferredRow = sourceTable.AsEnumerable().FirstOrDefault(Function(r) System.Convert.ToInt32(r("EntityID")) = preferredId)
                End If
                If preferredRow Is Nothing AndAlso Not String.IsNullOrWhiteSpace(preferredText) Then
                    ' Exact-only matching, so a text that fits several rows partially selects none
                    ' of them.
                    preferredRow = Me.FindEntityRow(sourceTable, preferredText, True)
                End If
                If preferredRow Is Nothing AndAlso sourceTable.Rows.Count > 0 Then
                    preferredRow = sourceTable.Rows(0)
                End If

                lookup.SelectRow(preferredRow)
            Finally
                Me._isFilteringAccountCombo = False
            End Try

            ' Records the chosen id once the flag is cleared, giving RestoreAccountComboSource a
            ' fallback.
            Me.RememberEntitySelection(accountCombo)
        End If
    End Sub

    ''' <summary>
    ''' Detaches and forgets the combo's current lookup, if it has one; a combo without one is left
    ''' untouched.
    ''' </summary>
    Private Sub DetachEntityLookup(ByVal accountCombo As ComboBox)
        Dim existing As LedgerPartyLookup = Nothing
        If Me._entityLookups.TryGetValue(accountCombo, existing) Then
            existing.Detach()
            Me._entityLookups.Remove(accountCombo)
        End If
    End Sub

    ''' <summary>
    ''' Fills the combo with one text item per expense and selects preferredText when present.
    ''' IndexOf returns -1 for a missing name, and the combo then falls back to the first expense.
    ''' </summary>
    Private Sub BindOperatingExpenseCombo(ByVal accountCombo As ComboBox, ByVal expenses As DataTable, ByVal preferredText As String)
        Me._isFilteringAccountCombo = True
        Try
            accountCombo.DropDownStyle = ComboBoxStyle.DropDownList
            accountCombo.Items.Clear()
            For Each expense As DataRow In expenses.Rows
                accountCombo.Items.Add(expense("ExpenseName").ToString())
            Next
            accountCombo.SelectedIndex = accountCombo.Items.IndexOf(preferredText)
            If accountCombo.SelectedIndex < 0 AndAlso accountCombo.Items.Count > 0 Then
                accountCombo.SelectedIndex = 0
            End If
        Finally
            Me._isFilteringAccountCombo = False
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the combo to a table and reselects in order: the preferred id, then an exact text
    ''' match against the stored full table, then the first row. Typed text is restored only for an
    ''' editable combo, since a pick-only list cannot hold free text.
    ''' </summary>
    Private Sub BindAccountCombo(ByVal accountCombo As ComboBox, ByVal table As DataTable, ByVal preferredId As Integer, ByVal preferredText As String)
        Me._isFilteringAccountCombo = True
        Try
            ' The source is cleared before the members change, so setting DisplayMember on the old
            ' binding cannot fail when the column names differ.
            accountCombo.DataSource = Nothing
            accountCombo.DisplayMember = "DisplayText"
            accountCombo.ValueMember = "EntityID"
            accountCombo.DataSource = table

            If preferredId > 0 Then
                accountCombo.SelectedValue = preferredId
            End If

            ' The match is searched in the stored full table, not in the table being bound, so a
            ' filtered list still resolves the text to an id.
            If accountCombo.SelectedIndex < 0 AndAlso Not String.IsNullOrWhiteSpace(preferredText) AndAlso Me._entitySources.ContainsKey(accountCombo) Then
                Dim matchedRow As DataRow = Me.FindEntityRow(Me._entitySources(accountCombo), preferredText, True)
                If matchedRow IsNot Nothing Then
                    accountCombo.SelectedValue = Convert.ToInt32(matchedRow("EntityID"))
                End If
            End If

            If accountCombo.SelectedIndex < 0 AndAlso accountCombo.Items.Count > 0 Then
                accountCombo.SelectedIndex = 0
            End If

            ' Skipped for DropDownList, where setting Text to a value not in the list would have
            ' no effect.
            If Not String.IsNullOrWhiteSpace(preferredText) AndAlso accountCombo.DropDownStyle <> ComboBoxStyle.DropDownList Then
                accountCombo.Text = preferredText.Trim()
                accountCombo.SelectionStart = accountCombo.Text.Length
                accountCombo.SelectionLength = 0
            End If
        Finally
            Me._isFilteringAccountCombo = False
        End Try
    End Sub

    ''' <summary>
    ''' The selection is remembered even during loading or filtering, so the fallback id stays
    ''' current; the balance refresh waits for user-driven changes.
    ''' </summary>
    Private Sub cmbFromAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFromAccount.SelectedIndexChanged
        Me.RememberEntitySelection(Me.cmbFromAccount)
        If Me._isLoading OrElse Me._isFilteringAccountCombo Then
            Return
        End If

        Me.UpdateBalanceLabels()
    End Sub

    Private Sub cmbToAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbToAccount.SelectedIndexChanged
        Me.RememberEntitySelection(Me.cmbToAccount)
        If Me._isLoading OrElse Me._isFilteringAccountCombo Then
            Return
        End If

        Me.UpdateBalanceLabels()
    End Sub

    ''' <summary>
    ''' Returns the trimmed TypeKey, either from SelectedValue when it is a string or from the
    ''' selected DataRowView's TypeKey column. Returns an empty string when nothing is selected.
    ''' </summary>
    Private Function GetSelectedTypeKey(ByVal target As ComboBox) As String
        If target Is Nothing Then
            Return ""
        End If

        If TypeOf target.SelectedValue Is String Then
            Return DirectCast(target.SelectedValue, String).Trim()
        End If

        Dim selectedRow As DataRowView = TryCast(target.SelectedItem, DataRowView)
        If selectedRow IsNot Nothing AndAlso selectedRow.Row.Table.Columns.Contains("TypeKey") Then
            Return selectedRow("TypeKey").ToString().Trim()
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Used for comparisons only; keys sent to the helpers are still passed as selected, not
    ''' normalized.
    ''' </summary>
    Private Function NormalizeType(ByVal typeKey As String) As String
        Return If(typeKey, "").Trim().ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Both texts are normalized by LedgerPartyLookup.NormalizeSearch before the culture-aware,
    ''' case-insensitive substring test.
    ''' </summary>
    Private Function ContainsEntitySearchText(ByVal sourceText As String, ByVal searchText As String) As Boolean
        Return Me.NormalizeEntitySearchText(sourceText).IndexOf(Me.NormalizeEntitySearchText(searchText), StringComparison.CurrentCultureIgnoreCase) >= 0
    End Function

    Private Function NormalizeEntitySearchText(ByVal value As String) As String
        Return LedgerPartyLookup.NormalizeSearch(value)
    End Function

    ''' <summary>
    ''' Stores the id only when the selected item is a row with a numeric EntityID, so plain-text
    ''' OTHER items and empty selections keep the previous value.
    ''' </summary>
    Private Sub RememberEntitySelection(ByVal accountCombo As ComboBox)
        Dim currentRow As DataRowView = TryCast(accountCombo.SelectedItem, DataRowView)
        If currentRow IsNot Nothing AndAlso currentRow.Row.Table.Columns.Contains("EntityID") AndAlso IsNumeric(currentRow("EntityID")) Then
            Me._lastEntityIds(accountCombo) = Convert.ToInt32(currentRow("EntityID"))
        End If
    End Sub

    ''' <summary>
    ''' Matches searchText against each row's display text, name and code. The first exact match,
    ''' without case, wins at once. With exactOnly False, a partial match counts only when it is the
    ''' only one, because an ambiguous text must not pick a party.
    ''' </summary>
    Private Function FindEntityRow(ByVal sourceTable As DataTable, ByVal searchText As String, ByVal exactOnly As Boolean) As DataRow
        If sourceTable Is Nothing Then
            Return Nothing
        End If

        Dim normalizedSearch As String = If(searchText, "").Trim()
        If normalizedSearch = "" Then
            Return Nothing
        End If

        Dim partialMatch As DataRow = Nothing
        Dim partialCount As Integer = 0

        For Each currentRow As DataRow In sourceTable.Rows
            Dim displayText As String = currentRow("DisplayText").ToString().Trim()
            Dim entityName As String = currentRow("EntityName").ToString().Trim()
            Dim entityCode As String = currentRow("EntityCode").ToString().Trim()

            Dim isExactMatch As Boolean = String.Equals(displayText, normalizedSearch, StringComparison.CurrentCultureIgnoreCase) OrElse
                                          String.Equals(entityName, normalizedSearch, StringComparison.CurrentCultureIgnoreCase) OrElse
                                          String.Equals(entityCode, normalizedSearch, StringComparison.CurrentCultureIgnoreCase)
            ' An exact match returns at once, even when earlier rows matched only partially.
            If isExactMatch Then
                Return currentRow
            End If

            ' Partial matches are collected but never returned while any exact match exists
            ' further down the table.
            If Not exactOnly AndAlso (Me.ContainsEntitySearchText(displayText, normalizedSearch) OrElse
                                      Me.ContainsEntitySearchText(entityName, normalizedSearch) OrElse
                                      Me.ContainsEntitySearchText(entityCode, normalizedSearch)) Then
                partialCount += 1
                partialMatch = currentRow
            End If
        Next

        ' For example, searching "al" against "Ali", "Salem" and "Omar" finds two partial matches
        ' and returns Nothing; against "Ali" and "Omar" it returns the Ali row.
        If partialCount = 1 Then
            Return partialMatch
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Rebinds the combo to the rows of its stored table whose text contains what the user typed,
    ''' keeps the typed text with the caret at its end, and opens the list while the combo has
    ''' focus. An empty search binds a full copy.
    ''' </summary>
    Private Sub FilterAccountCombo(ByVal accountCombo As ComboBox)
        If accountCombo Is Nothing OrElse Me._isFilteringAccountCombo OrElse Not Me._entitySources.ContainsKey(accountCombo) Then
            Return
        End If

        Dim sourceTable As DataTable = Me._entitySources(accountCombo)
        Dim searchText As String = accountCombo.Text.Trim()
        ' Clone copies the columns but no rows, so ImportRow below adds only the matches.
        Dim filteredTable As DataTable = sourceTable.Clone()

        If searchText = "" Then
            filteredTable = sourceTable.Copy()
        Else
            For Each currentRow As DataRow In sourceTable.Rows
                If Me.ContainsEntitySearchText(currentRow("DisplayText").ToString(), searchText) OrElse
                   Me.ContainsEntitySearchText(currentRow("EntityName").ToString(), searchText) OrElse
                   Me.ContainsEntitySearchText(currentRow("EntityCode").ToString(), searchText) Then
                    filteredTable.ImportRow(currentRow)
                End If
            Next
        End If

        ' Guards the rebinding so that its SelectedIndexChanged events neither refresh balances
        ' nor re-enter this method.
        Me._isFilteringAccountCombo = True
        Try
            accountCombo.DataSource = Nothing
            accountCombo.DisplayMember = "DisplayText"
            accountCombo.ValueMember = "EntityID"
            accountCombo.DataSource = filteredTable
            ' No row is selected after filtering, so the typed text is not replaced by the first
            ' match.
            accountCombo.SelectedIndex = -1
            accountCombo.Text = searchText
            accountCombo.SelectionStart = accountCombo.Text.Length
            accountCombo.SelectionLength = 0

            If accountCombo.Focused Then
                accountCombo.DroppedDown = True
                ' Resets the cursor, which can disappear after the list is opened from code while
                ' typing.
                Cursor.Current = Cursors.Default
            End If
        Finally
            Me._isFilteringAccountCombo = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns the combo to its full stored table when focus leaves or the list opens empty. The
    ''' current selection is kept, or else a unique partial text match is chosen, or else the last
    ''' remembered id; otherwise the combo is left empty. Balances are refreshed afterwards.
    ''' </summary>
    Private Sub RestoreAccountComboSource(ByVal accountCombo As ComboBox)
        If accountCombo Is Nothing OrElse Me._isFilteringAccountCombo OrElse Not Me._entitySources.ContainsKey(accountCombo) Then
            Return
        End If

        Dim sourceTable As DataTable = Me._entitySources(accountCombo)
        Dim preferredId As Integer = 0

        If accountCombo.SelectedValue IsNot Nothing AndAlso IsNumeric(accountCombo.SelectedValue) Then
            preferredId = Convert.ToInt32(accountCombo.SelectedValue)
        End If

        Dim currentText As String = accountCombo.Text.Trim()
        ' A copy is bound, so later filtering never alters the stored full table.
        Me.BindAccountCombo(accountCombo, sourceTable.Copy(), preferredId, currentText)

        ' A positive id was already reselected by BindAccountCombo; the text matching runs only
        ' when nothing was selected.
        If preferredId <= 0 Then
            Me._isFilteringAccountCombo = True
            Try
                Dim matchedRow As DataRow = Me.FindEntityRow(sourceTable, currentText, False)
                accountCombo.SelectedIndex = -1

                If matchedRow IsNot Nothing Then
                    accountCombo.SelectedValue = Convert.ToInt32(matchedRow("EntityID"))
                ElseIf Me._lastEntityIds.ContainsKey(accountCombo) Then
                    accountCombo.SelectedValue = Me._lastEntityIds(accountCombo)
                    If accountCombo.SelectedIndex < 0 Then
                        accountCombo.Text = ""
                    End If
                Else
                    accountCombo.Text = ""
                End If

                Me.RememberEntitySelection(accountCombo)
            Finally
                Me._isFilteringAccountCombo = False
            End Try
        End If

        Me.UpdateBalanceLabels()
    End Sub

    ''' <summary>
    ''' Called before saving. For OTHER a selected list item is enough. For other types either a
    ''' selected row, or a unique text match in the stored table, which it also selects. On failure
    ''' it warns with the field name, focuses the combo and returns False so the save stops.
    ''' </summary>
    Private Function EnsureValidEntitySelection(ByVal typeCombo As ComboBox, ByVal accountCombo As ComboBox, ByVal fieldDisplayName As String) As Boolean
        If Me.NormalizeType(Me.GetSelectedTypeKey(typeCombo)) = "OTHER" Then
            ' The Items.Contains check rejects a SelectedItem that is not an item of the list.
            If accountCombo.SelectedIndex >= 0 AndAlso accountCombo.Items.Contains(accountCombo.SelectedItem) Then
                Return True
            End If
        Else
            Dim selectedRow As DataRowView = TryCast(accountCombo.SelectedItem, DataRowView)
            If selectedRow IsNot Nothing Then
                Return True
            End If

            If Me._entitySources.ContainsKey(accountCombo) Then
                ' Partial matching is allowed here, but only a single match counts.
                Dim matchedRow As DataRow = Me.FindEntityRow(Me._entitySources(accountCombo), accountCombo.Text, False)
                If matchedRow IsNot Nothing Then
                    accountCombo.SelectedValue = Convert.ToInt32(matchedRow("EntityID"))
                    Return True
                End If
            End If
        End If

        MessageBox.Show("برجاء اختيار " & fieldDisplayName & " من القائمة بعد الفلترة.", "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        accountCombo.Focus()
        If accountCombo.DropDownStyle <> ComboBoxStyle.DropDownList Then
            accountCombo.SelectAll()
        End If

        Return False
    End Function

    ''' <summary>
    ''' For OTHER, name and code are both the combo text and EntityId stays Nothing. Otherwise all
    ''' three values come from the selected row. An empty selection gives an info object with empty
    ''' strings and no id.
    ''' </summary>
    Private Function GetSelectedEntityInfo(ByVal typeCombo As ComboBox, ByVal accountCombo As ComboBox) As SelectedEntityInfo
        Dim info As New SelectedEntityInfo()
        Dim typeKey As String = Me.GetSelectedTypeKey(typeCombo)

        If Me.NormalizeType(typeKey) = "OTHER" Then
            info.EntityName = If(accountCombo.Text, "").Trim()
            info.EntityCode = info.EntityName
            Return info
        End If

        Dim currentRow As DataRowView = TryCast(accountCombo.SelectedItem, DataRowView)
        If currentRow Is Nothing Then
            Return info
        End If

        Dim entityId As Integer = 0
        ' A non-numeric or null id leaves entityId at 0, and the check below then keeps EntityId
        ' as Nothing.
        Integer.TryParse(currentRow("EntityID").ToString(), entityId)
        If entityId > 0 Then
            info.EntityId = entityId
        End If
        info.EntityCode = currentRow("EntityCode").ToString().Trim()
        info.EntityName = currentRow("EntityName").ToString().Trim()
        Return info
    End Function

    ''' <summary>
    ''' Returns 0 when there is no current row, the row is not bound to a DataRowView, or it has no
    ''' MovementID column.
    ''' </summary>
    Private Function GetSelectedMovementId() As Integer
        If Me.dgvMovements.CurrentRow Is Nothing Then
            Return 0
        End If

        Dim currentRowData As DataRowView = TryCast(Me.dgvMovements.CurrentRow.DataBoundItem, DataRowView)
        If currentRowData Is Nothing OrElse Not currentRowData.Row.Table.Columns.Contains("MovementID") Then
            Return 0
        End If

        ' A DBNull id is converted to 0 instead of throwing.
        Return Convert.ToInt32(If(currentRowData("MovementID") Is DBNull.Value, 0, currentRowData("MovementID")))
    End Function

    ''' <summary>
    ''' Distinct positive MovementIDs of every row in the bound table, in table order. The table's
    ''' own rows are read, so the result does not depend on grid sorting. Rows whose ids do not
    ''' parse are skipped.
    ''' </summary>
    Private Function GetDisplayedMovementIds() As List(Of Integer)
        Dim movementIds As New List(Of Integer)()
        Dim sourceTable As DataTable = TryCast(Me.dgvMovements.DataSource, DataTable)
        If sourceTable Is Nothing OrElse Not sourceTable.Columns.Contains("MovementID") Then
            Return movementIds
        End If

        For Each currentRow As DataRow In sourceTable.Rows
            Dim movementId As Integer = 0
            Integer.TryParse(Me.GetReportTextValue(currentRow, "MovementID"), movementId)
            If movementId > 0 AndAlso Not movementIds.Contains(movementId) Then
                movementIds.Add(movementId)
            End If
        Next

        Return movementIds
    End Function

    ''' <summary>
    ''' Opens no movement; it only shows the correction message.
    ''' </summary>
    Private Sub LoadMovementForEdit(ByVal movementId As Integer)
        Me.ShowManualCorrectionMessage()
    End Sub

    ''' <summary>
    ''' Shared by every edit and delete entry point; it explains that a correction is made by
    ''' recording an opposite movement.
    ''' </summary>
    Private Sub ShowManualCorrectionMessage()
        MessageBox.Show("التعديل أو الحذف المباشر للحركات المالية غير متاح." & vbCrLf & vbCrLf &
                        "للتصحيح استخدم حركة جديدة فقط:" & vbCrLf &
                        "- إذا كانت الحركة القديمة توريد، سجل صرفًا جديدًا بالعكس." & vbCrLf &
                        "- إذا كانت الحركة القديمة صرفًا، سجل توريدًا جديدًا بالعكس." & vbCrLf &
                        "- أو استخدم إشعارًا/تسوية جديدة حسب الحالة.", "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Reads both sides' entity info and supplier balances. A side without a supplier balance gets
    ''' the helper's balance text, and a supplier side gets the before/after preview. The allocation
    ''' panel is refreshed last, because the destination may have become a different supplier.
    ''' </summary>
    Private Sub UpdateBalanceLabels()
        Dim fromInfo As SelectedEntityInfo = Me.GetSelectedEntityInfo(Me.cmbFromType, Me.cmbFromAccount)
        Dim toInfo As SelectedEntityInfo = Me.GetSelectedEntityInfo(Me.cmbToType, Me.cmbToAccount)
        Me._fromSupplierBalance = Me.ReadSupplierBalance(Me.cmbFromType, fromInfo)
        Me._toSupplierBalance = Me.ReadSupplierBalance(Me.cmbToType, toInfo)

        ' For a supplier side the helper text is skipped here; ShowSupplierBalancePreviews fills
        ' that label just below.
        If Not Me._fromSupplierBalance.HasValue Then
            Me.lblSourceBalance.Text = FinanceMovementHelper.GetFinanceMovementBalanceText(ModCS.cs, Me.GetSelectedTypeKey(Me.cmbFromType), fromInfo.EntityId, fromInfo.EntityCode, "رصيد المصدر")
        End If
        If Not Me._toSupplierBalance.HasValue Then
            Me.lblDestinationBalance.Text = FinanceMovementHelper.GetFinanceMovementBalanceText(ModCS.cs, Me.GetSelectedTypeKey(Me.cmbToType), toInfo.EntityId, toInfo.EntityCode, "رصيد الجهة")
        End If
        Me.ShowSupplierBalancePreviews()
        Me.RefreshInvoiceAllocation()
    End Sub

    ''' <summary>
    ''' Returns a value only when the raw type key is SUPPLIER and the entity has a code; otherwise
    ''' Nothing, which means the side is shown as plain balance text.
    ''' </summary>
    Private Function ReadSupplierBalance(ByVal typeCombo As ComboBox, ByVal info As SelectedEntityInfo) As Decimal?
        If Me.GetSelectedTypeKey(typeCombo) <> "SUPPLIER" OrElse info.EntityCode = "" Then
            Return Nothing
        End If
        Return FinanceMovementHelper.GetFinanceMovementBalanceValue(ModCS.cs, "SUPPLIER", info.EntityId, info.EntityCode)
    End Function

    ''' <summary>
    ''' Shows each supplier side's balance before and after the typed amount. The amount is added on
    ''' the source side and subtracted on the destination side. For example, a destination supplier
    ''' at 500 with an amount of 100 shows 500 before and 400 after. Sides without a supplier
    ''' balance are not touched.
    ''' </summary>
    Private Sub ShowSupplierBalancePreviews()
        If Me._fromSupplierBalance.HasValue Then
            Me.lblSourceBalance.Text = FormatSupplierBalancePreview(Me._fromSupplierBalance.Value, Me.nudAmount.Value)
        End If
        If Me._toSupplierBalance.HasValue Then
            Me.lblDestinationBalance.Text = FormatSupplierBalancePreview(Me._toSupplierBalance.Value, -Me.nudAmount.Value)
        End If
    End Sub

    ''' <summary>
    ''' The balance and the balance plus delta are both formatted by FormatSupplierMovementBalance,
    ''' one per line.
    ''' </summary>
    Private Shared Function FormatSupplierBalancePreview(ByVal currentBalance As Decimal, ByVal delta As Decimal) As String
        Return "قبل: " & FinanceMovementHelper.FormatSupplierMovementBalance(currentBalance) & Environment.NewLine & "بعد: " & FinanceMovementHelper.FormatSupplierMovementBalance(currentBalance + delta)
    End Function

    ''' <summary>
    ''' Only the preview and the allocation remainder change with the amount; no database read
    ''' happens here. The handle check skips changes made before the form is shown.
    ''' </summary>
    Private Sub nudAmount_ValueChanged(sender As Object, e As EventArgs) Handles nudAmount.ValueChanged
        If Me._isLoading OrElse Not Me.IsHandleCreated Then
            Return
        End If

        Me.ShowSupplierBalancePreviews()
        Me.UpdateAllocationRest()
    End Sub

    ''' <summary>
    ''' The save path stops at the first failed step: forced reason, both selections, cash access,
    ''' invoice allocations, then salary settlement. After that the helper saves the request. Only a
    ''' successful result resets the editor and reloads the grid; a failure leaves the entries so
    ''' the user can retry.
    ''' </summary>
    Private Sub btnSaveMovement_Click(sender As Object, e As EventArgs) Handles btnSaveMovement.Click
        If Me._savingMovement Then
            Return
        End If

        ' Reapplied in case the user changed types since the reason was last forced, so the
        ' request carries the current forced reason.
        Me.ApplyOperatingExpenseReason()
        If Not Me.EnsureValidEntitySelection(Me.cmbFromType, Me.cmbFromAccount, "حساب المصدر") Then
            Return
        End If
        If Not Me.EnsureValidEntitySelection(Me.cmbToType, Me.cmbToAccount, "حساب الجهة") Then
            Return
        End If

        Dim fromInfo As SelectedEntityInfo = Me.GetSelectedEntityInfo(Me.cmbFromType, Me.cmbFromAccount)
        Dim toInfo As SelectedEntityInfo = Me.GetSelectedEntityInfo(Me.cmbToType, Me.cmbToAccount)

        ' ===== Cash access verification before saving =====
        Try
            ' Every selected cash entity (safe/POS point/bank/e-wallet) must still be
            ' available to the current user.
            Dim accessChecks As New List(Of KeyValuePair(Of String, SelectedEntityInfo)) From {
                New KeyValuePair(Of String, SelectedEntityInfo)(Me.GetSelectedTypeKey(Me.cmbFromType), fromInfo),
                New KeyValuePair(Of String, SelectedEntityInfo)(Me.GetSelectedTypeKey(Me.cmbToType), toInfo)
            }
            ' Access is checked again at save time against a freshly loaded list, because
            ' permissions may have changed since the combo was filled.
            For Each pair In accessChecks
                Dim ptype = Me.NormalizeType(pair.Key)
                ' Suppliers, customers, employees and OTHER are not cash points and skip this
                ' check.
                If ptype <> "SAFE" AndAlso ptype <> "POS_POINT" AndAlso ptype <> "BANK" AndAlso ptype <> "EWALLET" Then Continue For
                Dim options As DataTable = EmployeeHelper.FilterFinanceEntitiesByCashAccess(FinanceMovementHelper.GetFinanceMovementEntities(ModCS.cs, pair.Key), ModCS.cs, Me._currentUserId, pair.Key)
                ' The side must have an id and that id must appear exactly once in the allowed
                ' list; otherwise the save stops with a warning.
                If Not pair.Value.EntityId.HasValue OrElse options.Select("EntityID = " & pair.Value.EntityId.Value.ToString()).Length <> 1 Then
                    MessageBox.Show("النقطة المالية غير متاحة أو لم تعد مسموحًا بها للموظف. أعد اختيار نقطة مسموح بها.", "الصرف والتوريد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            Next
        Catch ex2 As Exception
            MessageBox.Show("تعذر التحقق من صلاحية النقطة المالية: " & ex2.Message, "الصرف والتوريد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End Try

        ' توزيع اختياري على فواتير المورد (صرف دفعة)
        Dim allocations = Me.CollectInvoiceAllocations()
        ' Nothing means the user declined to save without allocation or the allocation was too
        ' large; an empty list means save with no splits.
        If allocations Is Nothing Then
            Return
        End If

        Dim request As New FinanceMovementSaveRequest() With {
            .InvoiceAllocations = allocations,
            .MovementDate = Date.Now,
            .OperationName = Me.cmbOperation.Text.Trim(),
            .FromTypeKey = Me.GetSelectedTypeKey(Me.cmbFromType),
            .FromEntityId = fromInfo.EntityId,
            .FromEntityCode = fromInfo.EntityCode,
            .FromEntityName = fromInfo.EntityName,
            .ToTypeKey = Me.GetSelectedTypeKey(Me.cmbToType),
            .ToEntityId = toInfo.EntityId,
            .ToEntityCode = toInfo.EntityCode,
            .ToEntityName = toInfo.EntityName,
            .Reason = Me.cmbReason.Text.Trim(),
            .Amount = Me.nudAmount.Value,
            .Notes = Me.txtNotes.Text.Trim(),
            .UserId = Me._currentUserId
        }

        ' A salary payment needs a disbursement to a selected employee, followed by a confirmed
        ' settlement dialog. The payroll preview's customer and debt are sent so the helper can
        ' compare them with what it finds when saving.
        If request.Reason = "صرف مرتب" Then
            ' Compares the raw type key with EMPLOYEE, as it was selected, not the normalized
            ' form.
            If Not (request.OperationName = "صرف" AndAlso request.ToTypeKey = "EMPLOYEE") OrElse Not request.ToEntityId.HasValue Then
                MessageBox.Show("اختر عملية صرف وجهتها الموظف لصرف المرتب.", "صرف مرتب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Try
                Dim preview = FinanceMovementHelper.GetEmployeePayrollPreview(ModCS.cs, request.ToEntityId.Value)
                Using settlementForm As New frmSalarySettlement(preview, request.Amount)
                    ' Cancelling the settlement dialog stops the save with nothing written.
                    If settlementForm.ShowDialog(Me) <> DialogResult.OK Then
                        Return
                    End If
                End Using
                request.PayrollRequestId = Me._payrollRequestId
                request.PayrollExpectedCustomerId = preview.CustomerId
                request.PayrollExpectedDebt = preview.DebtAmount
            Catch ex As Exception
                MessageBox.Show(ex.Message, "صرف مرتب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End Try
        End If

        ' The button stays disabled and the flag stays set only while the helper call runs.
        ' Finally restores both even if the call throws.
        Dim result As FinanceMovementSaveResult
        Try
            Me._savingMovement = True
            Me.btnSaveMovement.Enabled = False
            result = FinanceMovementHelper.SaveFinanceMovement(ModCS.cs, request)
        Finally
            Me._savingMovement = False
            Me.btnSaveMovement.Enabled = True
        End Try

        If Not result.Success Then
            MessageBox.Show(result.Message, "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        MessageBox.Show(result.Message, "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The reset clears the amount and allocation before the grid reload, so the next movement
        ' starts clean.
        Me.ResetEditorForNewMovement()
        Me.LoadMovementGrid()
        Me.UpdateBalanceLabels()
    End Sub

    Private Sub btnLoadMovements_Click(sender As Object, e As EventArgs) Handles btnLoadMovements.Click
        Me.LoadMovementGrid()
    End Sub

    Private Sub btnEditSelected_Click(sender As Object, e As EventArgs) Handles btnEditSelected.Click
        Me.ShowManualCorrectionMessage()
    End Sub

    Private Sub btnDeleteSelected_Click(sender As Object, e As EventArgs) Handles btnDeleteSelected.Click
        Me.ShowManualCorrectionMessage()
    End Sub

    ''' <summary>
    ''' Runs three passes of the same helper over the displayed direct movements: an audit only
    ''' (True), then, after the user confirms, the repair (False), then a second audit to verify.
    ''' The grid is reloaded after the repair, even when the verification fails.
    ''' </summary>
    Private Sub btnRepairLegacy_Click(sender As Object, e As EventArgs) Handles btnRepairLegacy.Click
        Dim movementIds As List(Of Integer) = Me.GetDisplayedMovementIds()
        If movementIds.Count = 0 Then
            MessageBox.Show("لا توجد حركات مباشرة ظاهرة ليتم فحصها.", "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' The True flag makes this pass report counts without changing anything, so the user sees
        ' the numbers before confirming.
        Dim auditResult As LegacyPostingRepairResult = FinanceMovementHelper.AuditAndRepairFinanceMovementLegacyEntries(ModCS.cs, movementIds, True)
        If Not auditResult.Success Then
            MessageBox.Show(auditResult.Message, "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If auditResult.NeedsRepairCount <= 0 Then
            MessageBox.Show("تم فحص " & auditResult.ScannedCount.ToString("N0") & " حركة، وكل القيود القديمة الخاصة بها سليمة بالفعل.", "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim confirmMessage As String = "تم فحص " & auditResult.ScannedCount.ToString("N0") & " حركة مباشرة." & vbCrLf &
                                       "عدد الحركات التي تحتاج إصلاحًا: " & auditResult.NeedsRepairCount.ToString("N0") & vbCrLf & vbCrLf &
                                       "سيتم إعادة توليد القيود القديمة فقط للحركات الناقصة." & vbCrLf &
                                       "هل تريد تنفيذ الإصلاح الآن؟"
        Dim answer As DialogResult = MessageBox.Show(confirmMessage, "الحركات المالية", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If answer <> DialogResult.Yes Then
            Return
        End If

        Dim repairResult As LegacyPostingRepairResult = FinanceMovementHelper.AuditAndRepairFinanceMovementLegacyEntries(ModCS.cs, movementIds, False)
        If Not repairResult.Success Then
            MessageBox.Show(repairResult.Message, "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The final counts shown come from this verification pass, while the repaired count comes
        ' from the repair pass.
        Dim verifyResult As LegacyPostingRepairResult = FinanceMovementHelper.AuditAndRepairFinanceMovementLegacyEntries(ModCS.cs, movementIds, True)
        If Not verifyResult.Success Then
            MessageBox.Show("تم الإصلاح، لكن تعذر تنفيذ إعادة الفحص النهائية:" & vbCrLf & verifyResult.Message, "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.LoadMovementGrid()
            Return
        End If

        Me.LoadMovementGrid()
        Dim summaryMessage As String = "تم إصلاح " & repairResult.RepairedCount.ToString("N0") & " حركة قديمة." & vbCrLf &
                                       "إجمالي الحركات المفحوصة: " & verifyResult.ScannedCount.ToString("N0") & vbCrLf &
                                       "الحركات المتبقية التي تحتاج إصلاحًا بعد إعادة الفحص: " & verifyResult.NeedsRepairCount.ToString("N0")
        If verifyResult.NeedsRepairCount <= 0 Then
            summaryMessage &= vbCrLf & vbCrLf & "تأكيد: كل الحركات الظاهرة تم فحصها وأصبحت سليمة من ناحية القيود القديمة."
            MessageBox.Show(summaryMessage, "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            summaryMessage &= vbCrLf & vbCrLf & "يوجد بعض الحركات ما زالت تحتاج مراجعة."
            MessageBox.Show(summaryMessage, "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnDeleteMovement_Click(sender As Object, e As EventArgs) Handles btnDeleteMovement.Click
        Me.ShowManualCorrectionMessage()
    End Sub

    ''' <summary>
    ''' Filters the list on each keystroke once loading is over; FilterAccountCombo itself skips
    ''' combos with no stored table.
    ''' </summary>
    Private Sub AccountCombo_TextUpdate(sender As Object, e As EventArgs) Handles cmbFromAccount.TextUpdate, cmbToAccount.TextUpdate
        If Me._isLoading Then
            Return
        End If

        Me.FilterAccountCombo(DirectCast(sender, ComboBox))
    End Sub

    ''' <summary>
    ''' Leaving the combo restores the full list and resolves the typed text to a selection.
    ''' </summary>
    Private Sub AccountCombo_Leave(sender As Object, e As EventArgs) Handles cmbFromAccount.Leave, cmbToAccount.Leave
        If Me._isLoading Then
            Return
        End If

        Me.RestoreAccountComboSource(DirectCast(sender, ComboBox))
    End Sub

    ''' <summary>
    ''' Opening the list with empty text restores the full list first, so a previous filter does not
    ''' hide entries.
    ''' </summary>
    Private Sub AccountCombo_DropDown(sender As Object, e As EventArgs) Handles cmbFromAccount.DropDown, cmbToAccount.DropDown
        If Me._isLoading Then
            Return
        End If

        Dim currentCombo As ComboBox = DirectCast(sender, ComboBox)
        If currentCombo.Text.Trim() = "" Then
            Me.RestoreAccountComboSource(currentCombo)
        End If
    End Sub

    Private Sub btnCancelEdit_Click(sender As Object, e As EventArgs) Handles btnCancelEdit.Click
        Me.ResetEditorForNewMovement()
    End Sub

    ''' <summary>
    ''' Header clicks (row index -1) are ignored; a double-click on a data row only shows the
    ''' correction message.
    ''' </summary>
    Private Sub dgvMovements_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMovements.CellDoubleClick
        If e.RowIndex < 0 Then
            Return
        End If

        Me.ShowManualCorrectionMessage()
    End Sub

    Private Sub dgvMovements_SelectionChanged(sender As Object, e As EventArgs) Handles dgvMovements.SelectionChanged
        Me.UpdateEditorActionState()
    End Sub

    Private Sub DeleteMovementById(ByVal movementId As Integer)
        Me.ShowManualCorrectionMessage()
    End Sub

    ''' <summary>
    ''' Loads the report for the date range and mode, then narrows it by the user's POS and safe
    ''' restrictions and by the preset. The result is rebound to the grid with the columns reapplied
    ''' and the footer recalculated. An inverted date range stops the load and moves focus to the
    ''' "to" date.
    ''' </summary>
    Private Sub LoadMovementGrid()
        If Me.dtpDateTo.Value < Me.dtpDateFrom.Value Then
            MessageBox.Show("قيمة إلى يجب أن تكون أكبر من أو تساوي قيمة من.", "الحركات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.dtpDateTo.Focus()
            Return
        End If

        ' The two radios are exclusive, so "not indirect" means direct.
        Dim reportMode As FinanceMovementReportMode = If(Me.rdoIndirect.Checked, FinanceMovementReportMode.IndirectOnly, FinanceMovementReportMode.DirectOnly)
        Dim restrictedPosIds As List(Of Integer) = EmployeeHelper.GetRestrictedPosPointIdsForProgramUser(ModCS.cs, Me._currentUserId)
        Dim restrictedSafeIds As List(Of Integer) = EmployeeHelper.GetRestrictedSafeIdsForProgramUser(ModCS.cs, Me._currentUserId)
        ' A non-Nothing restricted list marks a restricted user. Only in indirect mode is such a
        ' user limited to the current POS point; every other case passes 0.
        Dim pointId As Integer = If(reportMode = FinanceMovementReportMode.IndirectOnly AndAlso restrictedPosIds IsNot Nothing, FinanceRuntimeContext.CurrentPosPointId, 0)
        Dim sourceTable As DataTable = FinanceMovementHelper.GetFinanceMovementReportTable(ModCS.cs, Me.dtpDateFrom.Value, Me.dtpDateTo.Value, reportMode, pointId)
        ' With no active POS point, such a user sees the indirect movements of the allowed points.
        If reportMode = FinanceMovementReportMode.IndirectOnly AndAlso restrictedPosIds IsNot Nothing AndAlso pointId <= 0 Then
            ' Starts from an empty table with the same columns, so Merge builds the result from
            ' the allowed points' reports only.
            sourceTable = sourceTable.Clone()
            For Each allowedPointId As Integer In restrictedPosIds
                sourceTable.Merge(FinanceMovementHelper.GetFinanceMovementReportTable(ModCS.cs, Me.dtpDateFrom.Value, Me.dtpDateTo.Value, reportMode, allowedPointId))
            Next
            ' Re-sorts the merged rows newest first, because each point's rows were merged in one
            ' block after another.
            sourceTable = New DataView(sourceTable, "", "MovementDate DESC, Notes DESC", DataViewRowState.CurrentRows).ToTable()
        End If
        ' Direct rows are filtered here instead, row by row, against the allowed POS and safe ids.
        If reportMode = FinanceMovementReportMode.DirectOnly AndAlso (restrictedPosIds IsNot Nothing OrElse restrictedSafeIds IsNot Nothing) Then
            sourceTable = FilterDirectMovementsByCashAccess(sourceTable, restrictedPosIds, restrictedSafeIds)
        End If
        sourceTable = Me.ApplyPresetReportFilter(sourceTable)

        Me.EnsureMovementGridColumns()
        Me.dgvMovements.AutoGenerateColumns = False
        ' Cleared before rebinding, so the grid fully rebinds to the new table instead of keeping
        ' its old binding state.
        Me.dgvMovements.DataSource = Nothing
        Me.dgvMovements.DataSource = sourceTable
        Me.ApplyMovementGridColumnLayout()
        Me.UpdateFooterSummary(sourceTable)
        Me.UpdateEditorActionState()
    End Sub

    ''' <summary>
    ''' Keeps a direct movement when none of its sides is a POS point or safe, or when at least one
    ''' cash side is allowed. A Nothing list allows every id of that kind. For example, a safe 3 to
    ''' POS 9 row with allowed POS ids {9} and safes {1} is kept because the POS side is allowed.
    ''' </summary>
    Private Function FilterDirectMovementsByCashAccess(ByVal source As DataTable, ByVal allowedPosIds As List(Of Integer), ByVal allowedSafeIds As List(Of Integer)) As DataTable
        If source Is Nothing OrElse Not source.Columns.Contains("FromTypeKey") Then Return source
        Dim filtered As DataTable = source.Clone()
        For Each row As DataRow In source.Rows
            Dim hasCash As Boolean = False
            Dim allowed As Boolean = False
            For Each side As String In {"From", "To"}
                Dim typeKey As String = Me.GetReportTypeKeyValue(row, side & "TypeKey")
                ' Val parses the leading number and yields 0 for an empty or non-numeric id; 0 is
                ' then treated like any other id when checked against the lists.
                Dim entityId As Integer = CInt(Val(Me.GetReportTextValue(row, side & "EntityID")))
                If typeKey = "POS_POINT" Then
                    hasCash = True
                    If allowedPosIds Is Nothing OrElse allowedPosIds.Contains(entityId) Then allowed = True
                ElseIf typeKey = "SAFE" Then
                    hasCash = True
                    If allowedSafeIds Is Nothing OrElse allowedSafeIds.Contains(entityId) Then allowed = True
                End If
            Next
            If allowed OrElse Not hasCash Then filtered.ImportRow(row)
        Next
        Return filtered
    End Function

    ''' <summary>
    ''' Generic keeps every row; other presets keep only the rows MatchesPresetReportFilter accepts,
    ''' in a new table with the same columns.
    ''' </summary>
    Private Function ApplyPresetReportFilter(ByVal source As DataTable) As DataTable
        If source Is Nothing OrElse _preset = FinanceMovementPreset.Generic Then
            Return source
        End If

        Dim filteredTable As DataTable = source.Clone()

        For Each currentRow As DataRow In source.Rows
            If Me.MatchesPresetReportFilter(currentRow) Then
                filteredTable.ImportRow(currentRow)
            End If
        Next

        Return filteredTable
    End Function

    ''' <summary>
    ''' A row passes when its party type fits the preset or its reason text contains one of the
    ''' preset's keywords; a reason match alone is enough.
    ''' </summary>
    Private Function MatchesPresetReportFilter(ByVal row As DataRow) As Boolean
        Dim fromTypeKey As String = Me.GetReportTypeKeyValue(row, "FromTypeKey")
        Dim toTypeKey As String = Me.GetReportTypeKeyValue(row, "ToTypeKey")
        Dim reasonText As String = Me.GetReportTextValue(row, "Reason")

        Select Case _preset
            Case FinanceMovementPreset.SupplierPayment
                Return toTypeKey = "SUPPLIER" OrElse reasonText.Contains("مورد") OrElse reasonText.Contains("سند دفع")
            Case FinanceMovementPreset.CustomerReceipt
                Return fromTypeKey = "CUSTOMER" OrElse reasonText.Contains("عميل") OrElse reasonText.Contains("سند قبض")
            Case FinanceMovementPreset.GeneralExpense
                Return toTypeKey = "OTHER" OrElse reasonText.Contains("مصروف") OrElse reasonText.Contains("سند صرف")
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Returns the trimmed, upper-cased type key, or an empty string when the column is missing or
    ''' null.
    ''' </summary>
    Private Function GetReportTypeKeyValue(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then
            Return ""
        End If

        Return Me.NormalizeType(Me.GetReportTextValue(row, columnName))
    End Function

    ''' <summary>
    ''' Empty string for a null row, a missing column or DBNull; otherwise the trimmed text of the
    ''' value.
    ''' </summary>
    Private Function GetReportTextValue(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return ""
        End If

        Return row(columnName).ToString().Trim()
    End Function

    ''' <summary>
    ''' Counts the rows and adds up their Amount values, treating nulls as 0. An Amount column
    ''' missing from the table would throw here.
    ''' </summary>
    Private Sub UpdateFooterSummary(ByVal table As DataTable)
        Dim movementCount As Integer = 0
        Dim totalAmount As Decimal = 0D

        If table IsNot Nothing Then
            movementCount = table.Rows.Count
            For Each row As DataRow In table.Rows
                totalAmount += Me.ConvertToFooterDecimal(row("Amount"))
            Next
        End If

        Me.lblFooterSummary.Text = "خلال فترة: " &
                                   Me.dtpDateFrom.Value.ToString("yyyy/MM/dd hh:mm:ss tt") &
                                   " - " &
                                   Me.dtpDateTo.Value.ToString("yyyy/MM/dd hh:mm:ss tt") &
                                   "   |   إجمالي المبالغ: " &
                                   totalAmount.ToString("N2") &
                                   "   |   عدد الحركات: " &
                                   movementCount.ToString()
    End Sub

    ''' <summary>
    ''' Nothing and DBNull become 0; any other value goes through Convert.ToDecimal.
    ''' </summary>
    Private Function ConvertToFooterDecimal(ByVal value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0D
        End If

        Return Convert.ToDecimal(value)
    End Function

    Private Sub dtpDateFrom_ValueChanged(sender As Object, e As EventArgs) Handles dtpDateFrom.ValueChanged
    End Sub

    ''' <summary>
    ''' Each radio raises CheckedChanged twice on a switch: the one being unchecked returns at the
    ''' Checked test, so the report is reloaded once.
    ''' </summary>
    Private Sub MovementReportMode_CheckedChanged(sender As Object, e As EventArgs) Handles rdoDirect.CheckedChanged, rdoIndirect.CheckedChanged
        If Me._isLoading Then
            Return
        End If

        Dim radioButton As RadioButton = TryCast(sender, RadioButton)
        If radioButton Is Nothing OrElse Not radioButton.Checked Then
            Return
        End If

        Me.LoadMovementGrid()
    End Sub

    ''' <summary>
    ''' Builds the allocation panel's controls and a grid with one column per invoice field, in
    ''' which only PayNow can be edited. Handlers tie the checkbox to loading, the button to
    ''' AutoAllocate, cell edits to the remaining amount, and panel resizes to the inner layout.
    ''' </summary>
    Private Sub InitializeAllocationPanel()
        pnlAllocation.RightToLeft = RightToLeft.Yes
        pnlAllocation.Controls.Add(chkAllocate)
        pnlAllocation.Controls.Add(dgvAllocation)
        pnlAllocation.Controls.Add(btnAutoAllocate)
        pnlAllocation.Controls.Add(lblAllocationRest)
        Me.Controls.Add(pnlAllocation)
        ' Brought to the front so it is drawn over any form control it overlaps when placed under
        ' the editor.
        pnlAllocation.BringToFront()

        chkAllocate.Font = New Font(Me.Font.FontFamily, 10.5F, FontStyle.Bold)
        lblAllocationRest.Font = New Font(Me.Font.FontFamily, 10.5F, FontStyle.Bold)
        btnAutoAllocate.Font = New Font(Me.Font.FontFamily, 10.0F, FontStyle.Bold)

        With dgvAllocation
            .RightToLeft = RightToLeft.Yes
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeRows = False
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .BackgroundColor = Color.White
            .EditMode = DataGridViewEditMode.EditOnEnter
        End With

        Me.AddAllocationColumn("ST_ID", "مسلسل", 60, "0")
        Me.AddAllocationColumn("InvoiceDate", "التاريخ", 110, "yyyy/MM/dd")
        Me.AddAllocationColumn("InvoiceNo", "رقم فاتورة المورد", 110, "")
        Me.AddAllocationColumn("ItemsCount", "عدد الأصناف", 70, "0")
        Me.AddAllocationColumn("NetTotal", "إجمالي الفاتورة", 100, "N2")
        Me.AddAllocationColumn("Paid", "المدفوع", 100, "N2")
        Me.AddAllocationColumn("Remaining", "الباقي", 100, "N2")
        Me.AddAllocationColumn("PaymentStatus", "حالة السداد", 90, "")
        Me.AddAllocationColumn("PayNow", "سداد", 100, "N2")

        AddHandler dgvAllocation.CellFormatting, Sub(s, e)
                                                     ' Only the PaymentStatus cells are coloured: the
                                                     ' partly-paid text shows in orange and any other
                                                     ' status in red.
                                                     If e.RowIndex < 0 OrElse dgvAllocation.Columns(e.ColumnIndex).Name <> "PaymentStatus" Then Return
                                                     e.CellStyle.ForeColor = If(Convert.ToString(e.Value) = "مسدد جزئياً", Color.DarkOrange, Color.Red)
                                                 End Sub

        Me.dgvAllocation.Columns("PayNow").ReadOnly = False
        Me.dgvAllocation.Columns("PayNow").DefaultCellStyle.BackColor = Color.LightYellow
        Me.dgvAllocation.Columns("PayNow").DefaultCellStyle.ForeColor = Color.Blue

        AddHandler Me.chkAllocate.CheckedChanged, Sub() Me.OnAllocateToggled()
        AddHandler Me.btnAutoAllocate.Click, Sub() Me.AutoAllocate()
        AddHandler Me.dgvAllocation.CellEndEdit, Sub() Me.UpdateAllocationRest()
        AddHandler Me.dgvAllocation.CellValidating, AddressOf Me.dgvAllocation_CellValidating
        ' Cancels DataError so that a bad value in the decimal PayNow cell does not raise the
        ' grid's default error dialog.
        AddHandler Me.dgvAllocation.DataError, Sub(s, e) e.Cancel = True
        AddHandler Me.pnlAllocation.Resize, Sub() Me.ArrangeAllocationPanel()
    End Sub

    ''' <summary>
    ''' Creates a read-only, unsortable text column bound by name; an empty format keeps the grid's
    ''' default.
    ''' </summary>
    Private Sub AddAllocationColumn(ByVal name As String, ByVal header As String, ByVal weight As Integer, ByVal format As String)
        Dim column As New DataGridViewTextBoxColumn() With {
            .Name = name,
            .DataPropertyName = name,
            .HeaderText = header,
            .FillWeight = weight,
            .ReadOnly = True,
            .SortMode = DataGridViewColumnSortMode.NotSortable
        }
        If format <> "" Then
            column.DefaultCellStyle.Format = format
        End If
        Me.dgvAllocation.Columns.Add(column)
    End Sub

    ''' <summary>
    ''' The checkbox stays at the top right. The grid, the auto button and the remainder label are
    ''' shown only when the checkbox is checked, and they fill the space below the checkbox row.
    ''' </summary>
    Private Sub ArrangeAllocationPanel()
        Dim width As Integer = Me.pnlAllocation.ClientSize.Width
        Me.chkAllocate.Location = New Point(width - Me.chkAllocate.Width - 12, 6)

        Dim expanded As Boolean = Me.chkAllocate.Checked
        Me.dgvAllocation.Visible = expanded
        Me.btnAutoAllocate.Visible = expanded
        Me.lblAllocationRest.Visible = expanded
        If Not expanded Then
            Return
        End If

        ' At the expanded height of 230, the client height less its border leaves the grid about
        ' 150 pixels after subtracting the 34-pixel top row and 44 pixels for the buttons.
        Me.dgvAllocation.SetBounds(8, AllocationCollapsedHeight, width - 16, Me.pnlAllocation.ClientSize.Height - AllocationCollapsedHeight - 44)
        Me.btnAutoAllocate.SetBounds(width - 8 - 150, Me.dgvAllocation.Bottom + 6, 150, 32)
        Me.lblAllocationRest.SetBounds(Me.btnAutoAllocate.Left - 12 - 260, Me.dgvAllocation.Bottom + 6, 260, 32)
    End Sub

    ''' <summary>
    ''' Returns the bottom edge that the filters should follow. When the panel or the editor is
    ''' hidden this is the editor's bottom. Otherwise the panel is placed 6 pixels below the editor,
    ''' at 230 or 34 pixels high depending on the checkbox, and its bottom is returned.
    ''' </summary>
    Private Function PlaceAllocationPanel(ByVal contentLeft As Integer, ByVal contentWidth As Integer) As Integer
        If Not Me.pnlAllocation.Visible OrElse Not Me.pnlEditor.Visible Then
            Return Me.pnlEditor.Bottom
        End If

        Dim panelHeight As Integer = If(Me.chkAllocate.Checked, AllocationExpandedHeight, AllocationCollapsedHeight)
        Me.pnlAllocation.SetBounds(contentLeft, Me.pnlEditor.Bottom + 6, contentWidth, panelHeight)
        Me.ArrangeAllocationPanel()
        Return Me.pnlAllocation.Bottom
    End Function

    ''' <summary>
    ''' True, with the supplier id, only for the operation صرف to a SUPPLIER destination that has a
    ''' positive entity id; otherwise False with supplierId 0.
    ''' </summary>
    Private Function IsSupplierPaymentSelected(ByRef supplierId As Integer) As Boolean
        supplierId = 0
        If If(Me.cmbOperation.Text, "").Trim() <> "صرف" Then Return False
        If Me.NormalizeType(Me.GetSelectedTypeKey(Me.cmbToType)) <> "SUPPLIER" Then Return False

        Dim info As SelectedEntityInfo = Me.GetSelectedEntityInfo(Me.cmbToType, Me.cmbToAccount)
        If Not info.EntityId.HasValue OrElse info.EntityId.Value <= 0 Then Return False

        supplierId = info.EntityId.Value
        Return True
    End Function

    ''' <summary>
    ''' Shows the allocation panel only for a disbursement to a specific supplier. Leaving that case
    ''' unchecks the box and drops the invoices. Switching to another supplier reloads the invoices
    ''' only if the box is checked. A change in visibility reruns the whole layout.
    ''' </summary>
    Private Sub RefreshInvoiceAllocation()
        ' Review mode never shows the panel, and the flag stops re-entry from the layout and
        ' checkbox events raised below.
        If Me._refreshingAllocation OrElse Me._startInReviewMode Then Return
        Me._refreshingAllocation = True
        Try
            Dim supplierId As Integer
            Dim visible As Boolean = Me.IsSupplierPaymentSelected(supplierId)

            If Not visible Then
                Me.chkAllocate.Checked = False
                Me._allocationSupplierId = 0
                Me.dgvAllocation.DataSource = Nothing
            ElseIf supplierId <> Me._allocationSupplierId Then
                Me._allocationSupplierId = supplierId
                If Me.chkAllocate.Checked Then Me.LoadAllocationInvoices() Else Me.dgvAllocation.DataSource = Nothing
            End If

            ' Layout runs only when visibility actually changes, so an ordinary balance refresh
            ' does not reposition controls.
            If Me.pnlAllocation.Visible <> visible Then
                Me.pnlAllocation.Visible = visible
                Me.ArrangeResponsiveLayout()
            End If

            Me.UpdateAllocationRest()
        Finally
            Me._refreshingAllocation = False
        End Try
    End Sub

    ''' <summary>
    ''' Checking loads the invoices of the current supplier, if any; unchecking drops them. The
    ''' layout follows either way because the panel height changes.
    ''' </summary>
    Private Sub OnAllocateToggled()
        If Me.chkAllocate.Checked AndAlso Me._allocationSupplierId > 0 Then
            Me.LoadAllocationInvoices()
        ElseIf Not Me.chkAllocate.Checked Then
            Me.dgvAllocation.DataSource = Nothing
        End If
        Me.ArrangeResponsiveLayout()
        Me.UpdateAllocationRest()
    End Sub

    ''' <summary>
    ''' Loads the supplier's open invoices and adds a decimal PayNow column set to 0 for each row.
    ''' All other columns are made read-only. On an empty result the remainder label says so; a
    ''' failure warns and clears the grid.
    ''' </summary>
    Private Sub LoadAllocationInvoices()
        Try
            Dim table As DataTable = SupplierPaymentAllocationHelper.GetSupplierOpenInvoices(ModCS.cs, Me._allocationSupplierId)
            ' PayNow is added to the table itself, so amounts typed in the grid are stored in the
            ' rows that AllocatedTotal and CollectInvoiceAllocations read.
            Dim payNowColumn = table.Columns.Add("PayNow", GetType(Decimal))
            payNowColumn.DefaultValue = 0D
            For Each row As DataRow In table.Rows
                row("PayNow") = 0D
            Next
            ' كل الأعمدة للقراءة فقط عدا عمود الإدخال
            For Each column As DataColumn In table.Columns
                ' Makes the data columns refuse edits as well as the grid columns, so only PayNow
                ' can change in the rows.
                column.ReadOnly = (column.ColumnName <> "PayNow")
            Next
            Me.dgvAllocation.DataSource = table
            If table.Rows.Count = 0 Then
                Me.lblAllocationRest.Text = "لا توجد فواتير مستحقة لهذا المورد."
            End If
        Catch ex As Exception
            MessageBox.Show("تعذر تحميل فواتير المورد: " & ex.Message, "توزيع على الفواتير", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.dgvAllocation.DataSource = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Nothing when the grid has no DataTable bound.
    ''' </summary>
    Private Function AllocationTable() As DataTable
        Return TryCast(Me.dgvAllocation.DataSource, DataTable)
    End Function

    ''' <summary>
    ''' Sum of PayNow over all rows, with DBNull counted as 0; 0 when no table is bound.
    ''' </summary>
    Private Function AllocatedTotal() As Decimal
        Dim table As DataTable = Me.AllocationTable()
        If table Is Nothing Then
            Return 0D
        End If
        Return table.AsEnumerable().Sum(Function(r) If(IsDBNull(r("PayNow")), 0D, CDec(r("PayNow"))))
    End Function

    ''' <summary>
    ''' Shows the amount minus the allocated total, in red when negative and green otherwise. It
    ''' does nothing while the box is unchecked or no invoices are loaded, which keeps the "no
    ''' invoices" message.
    ''' </summary>
    Private Sub UpdateAllocationRest()
        If Not Me.chkAllocate.Checked Then
            Return
        End If

        Dim table As DataTable = Me.AllocationTable()
        If table Is Nothing OrElse table.Rows.Count = 0 Then
            Return
        End If

        ' For example, an amount of 1000 with 600 allocated shows 400; with 1100 allocated it
        ' shows -100 in red.
        Dim rest As Decimal = Me.nudAmount.Value - Me.AllocatedTotal()
        Me.lblAllocationRest.Text = "باقي المبلغ: " & rest.ToString("N2")
        Me.lblAllocationRest.ForeColor = If(rest < 0D, Color.Red, Color.DarkGreen)
    End Sub

    ''' <summary>
    ''' Fills PayNow in table order from the typed amount, giving each invoice up to its Remaining
    ''' until the pool runs out. For example, 300 against remaining amounts of 200, 150 and 100
    ''' gives 200, 100 and 0. Earlier manual amounts are overwritten.
    ''' </summary>
    Private Sub AutoAllocate()
        Dim table As DataTable = Me.AllocationTable()
        If table Is Nothing Then
            Return
        End If

        ' Commits a cell still being edited first, so the loop does not overwrite a value that the
        ' grid commits afterwards.
        Me.dgvAllocation.EndEdit()

        Dim pool As Decimal = Me.nudAmount.Value
        For Each row As DataRow In table.Rows
            Dim remaining As Decimal = CDec(row("Remaining"))
            Dim give As Decimal = Math.Min(remaining, pool)
            row("PayNow") = Math.Max(0D, give)
            pool -= Math.Max(0D, give)
        Next

        Me.UpdateAllocationRest()
    End Sub

    ''' <summary>
    ''' Checks only PayNow edits. An empty value passes, while a negative or unparsable amount, or
    ''' one above the invoice's Remaining plus half a cent, cancels the edit with a warning.
    ''' </summary>
    Private Sub dgvAllocation_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs)
        If Me.dgvAllocation.Columns(e.ColumnIndex).Name <> "PayNow" Then
            Return
        End If
        Dim text As String = If(e.FormattedValue, "").ToString().Trim()
        If text = "" Then
            Return
        End If
        Dim value As Decimal
        If Not Decimal.TryParse(text, value) OrElse value < 0D Then
            MessageBox.Show("اكتب مبلغًا صحيحًا.", "توزيع على الفواتير", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
            Return
        End If
        Dim remaining As Decimal = CDec(Me.dgvAllocation.Rows(e.RowIndex).Cells("Remaining").Value)
        ' The 0.005 tolerance lets a rounded display value such as 99.995 shown as 100.00 pass for
        ' an invoice with 100.00 remaining.
        If value > remaining + 0.005D Then
            MessageBox.Show("السداد أكبر من الباقي على الفاتورة (" & remaining.ToString("N2") & ").", "توزيع على الفواتير", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty list when the panel is hidden or unchecked. Otherwise it returns one
    ''' allocation per invoice with a positive PayNow. It returns Nothing to stop the save when
    ''' nothing was allocated and the user declines, or when the total exceeds the amount by more
    ''' than half a cent.
    ''' </summary>
    Private Function CollectInvoiceAllocations() As List(Of SupplierInvoiceAllocation)
        Dim result As New List(Of SupplierInvoiceAllocation)
        If Not Me.pnlAllocation.Visible OrElse Not Me.chkAllocate.Checked Then
            Return result
        End If

        ' Commits any open PayNow edit so that the last typed value is counted.
        Me.dgvAllocation.EndEdit()
        Dim table As DataTable = Me.AllocationTable()
        If table Is Nothing Then
            Return result
        End If

        For Each row As DataRow In table.Rows
            Dim give As Decimal = If(IsDBNull(row("PayNow")), 0D, CDec(row("PayNow")))
            If give > 0D Then
                result.Add(New SupplierInvoiceAllocation() With {
                    .StockId = CInt(row("ST_ID")),
                    .Amount = give
                })
            End If
        Next

        ' Checked with no allocated amount, the user is asked whether to save without allocation;
        ' Yes returns the empty list.
        If result.Count = 0 Then
            If MessageBox.Show("لم يتم توزيع أي مبلغ على الفواتير. حفظ الصرف بدون توزيع؟", "توزيع على الفواتير", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Return Nothing
            End If
        ElseIf result.Sum(Function(a) a.Amount) > Me.nudAmount.Value + 0.005D Then
            MessageBox.Show("مجموع السداد على الفواتير أكبر من مبلغ الصرف.", "توزيع على الفواتير", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If
        Return result
    End Function

    Private Sub ResetInvoiceAllocation()
        Me.chkAllocate.Checked = False
        Me._allocationSupplierId = 0
        Me.dgvAllocation.DataSource = Nothing
    End Sub

    ' فتح شاشة بنود المصروفات، ثم إعادة تحميل قائمة البنود إن كان النوع المختار "OTHER"
    Private Sub OpenExpenseDefinitions()
        Using form As New frmOperatingExpenses(ModCS.cs)
            form.ShowDialog(Me)
        End Using
        ' Reloads only sides whose type is OTHER, passing the current text so the chosen expense
        ' stays selected if it still exists.
        If Me.NormalizeType(Me.GetSelectedTypeKey(Me.cmbFromType)) = "OTHER" Then
            Me.ReloadEntityCombo(Me.cmbFromType, Me.cmbFromAccount, 0, Me.cmbFromAccount.Text)
        End If
        If Me.NormalizeType(Me.GetSelectedTypeKey(Me.cmbToType)) = "OTHER" Then
            Me.ReloadEntityCombo(Me.cmbToType, Me.cmbToAccount, 0, Me.cmbToAccount.Text)
        End If
    End Sub

#Region "Helper Classes"

    ''' <summary>
    ''' Plain holder of the chosen party. EntityId stays Nothing for OTHER and for ids that are
    ''' missing or not positive; code and name default to empty strings.
    ''' </summary>
    Private Class SelectedEntityInfo
        Public Property EntityId As Integer?
        Public Property EntityCode As String = ""
        Public Property EntityName As String = ""
    End Class
#End Region
End Class
