' Runs ad-hoc SQL typed into txtQuery and builds the stock-diagnosis SQL text used by the form's
' stock grids. ExecuteQuery splits the text on GO lines, loads SELECT/WITH batches through a data
' adapter into dgwResult and sends every other batch to ExecuteNonQuery. Each stock query starts
' from BuildMovementAggregateCte, which computes a running balance per
' warehouse/product/barcode/expiry group over dbo.StockMovement and condenses it into MovementAgg;
' the issue, comparison, repair and doctor builders append their own final SELECT.
' ApplyStockComparisonFilter filters on columns that BuildStockComparisonQuery produces, so the
' two must change together.
Imports System.Data.SqlClient

Partial Public Class frmSqlQueryRunner
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Re-filters the already loaded comparison table in memory, without a database round trip, and
    ''' reports total versus visible counts.
    ''' </summary>
    Private Sub ApplyStockComparisonFilter()
        ' Nothing has been loaded yet, so there is nothing to filter.
        If _stockComparisonTable Is Nothing Then
            Return
        End If

        ' The default text applies when the combo box is missing or has no selection.
        Dim filterText As String = "الكل"
        If cboStockComparisonFilter IsNot Nothing AndAlso cboStockComparisonFilter.SelectedItem IsNot Nothing Then
            filterText = cboStockComparisonFilter.SelectedItem.ToString()
        End If

        Dim rowFilter As String = String.Empty

        ' Any text with no Case, including the default, leaves rowFilter empty, which shows every
        ' row. The column names and string values here must match what BuildStockComparisonQuery
        ' returns.
        Select Case filterText
            Case "مراجعة يدوية"
                rowFilter = "CanAutoRepair = false"
            Case "جاهز للتصحيح"
                rowFilter = "CanAutoRepair = true"
            Case IssueTypeNegativeCurrent
                rowFilter = "DifferenceType = 'NegativeBalance'"
            Case "هبوط أثناء التسلسل"
                rowFilter = "DifferenceType = 'NegativeStep'"
            Case "بدون مرجع"
                rowFilter = "RootCauseCode = 'MissingReference'"
            Case "بدون باركود"
                rowFilter = "RootCauseCode = 'MissingBarcode'"
            Case "بدون صلاحية"
                rowFilter = "RootCauseCode = 'MissingExpiry'"
        End Select

        _stockComparisonTable.DefaultView.RowFilter = rowFilter
        ' The sort columns are the ones BuildStockComparisonQuery returns, with ExpiryDateText as
        ' its yyyy-mm-dd form.
        _stockComparisonTable.DefaultView.Sort = "ProductCode ASC, Barcode ASC, ExpiryDateText ASC"
        dgwStockComparison.DataSource = _stockComparisonTable.DefaultView

        Dim visibleCount As Integer = _stockComparisonTable.DefaultView.Count

        ' Rows.Count is the unfiltered total, while visibleCount reflects the filter.
        If _stockComparisonTable.Rows.Count = 0 Then
            lblStockComparisonStatus.Text = "لا توجد تنبيهات حالية في StockMovement."
        Else
            lblStockComparisonStatus.Text = "إجمالي التنبيهات: " & _stockComparisonTable.Rows.Count.ToString() &
                                            " | المعروض الآن: " & visibleCount.ToString() &
                                            " | الفلتر: " & filterText
        End If
    End Sub
    ''' <summary>
    ''' Applies the shared look to every grid, then sets number formats on designer-defined columns.
    ''' Each Columns("name") lookup assumes that column exists; a missing name yields Nothing and
    ''' the following property access throws.
    ''' </summary>
    Private Sub ApplyGridStyles()
        ConfigureDataGridView(dgwResult)
        ConfigureDataGridView(dgwStockIssues)

        If Me.dgwStockDoctorSummary IsNot Nothing Then
            ConfigureDataGridView(Me.dgwStockDoctorSummary)
            ' With auto-generation off, bound data fills only the designer columns whose
            ' DataPropertyName matches a result column.
            Me.dgwStockDoctorSummary.AutoGenerateColumns = False

            Me.dgwStockDoctorSummary.Columns("colDoctorTempQty").DefaultCellStyle.Format = "N2"
            Me.dgwStockDoctorSummary.Columns("colDoctorMovementQty").DefaultCellStyle.Format = "N2"
            Me.dgwStockDoctorSummary.Columns("colDoctorDifferenceQty").DefaultCellStyle.Format = "N2"
            Me.dgwStockDoctorSummary.Columns("colDoctorTempQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgwStockDoctorSummary.Columns("colDoctorMovementQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgwStockDoctorSummary.Columns("colDoctorDifferenceQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgwStockDoctorSummary.Columns("colDoctorStateText").DefaultCellStyle.WrapMode = DataGridViewTriState.True
            Me.dgwStockDoctorSummary.Columns("colDoctorSuggestedAction").DefaultCellStyle.WrapMode = DataGridViewTriState.True
        End If

        If Me.dgwStockDoctorMovements IsNot Nothing Then
            ConfigureDataGridView(Me.dgwStockDoctorMovements)
            Me.dgwStockDoctorMovements.AutoGenerateColumns = False

            Me.dgwStockDoctorMovements.Columns("colDoctorQty").DefaultCellStyle.Format = "N2"
            Me.dgwStockDoctorMovements.Columns("colDoctorSignedQty").DefaultCellStyle.Format = "N2"
            Me.dgwStockDoctorMovements.Columns("colDoctorRunningBalance").DefaultCellStyle.Format = "N2"

            Me.dgwStockDoctorMovements.Columns("colDoctorQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgwStockDoctorMovements.Columns("colDoctorSignedQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.dgwStockDoctorMovements.Columns("colDoctorRunningBalance").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If

        If Me.dgwStockComparison IsNot Nothing Then
            ConfigureDataGridView(Me.dgwStockComparison)
            Me.dgwStockComparison.AutoGenerateColumns = False
            ConfigureStockComparisonColumns()
        End If

        ' This grid keeps its AutoGenerateColumns setting, unlike the others.
        If Me.dgwLegacyReconciliation IsNot Nothing Then
            ConfigureDataGridView(Me.dgwLegacyReconciliation)

            Me.dgwLegacyReconciliation.Columns("colLegacySuggestedAction").DefaultCellStyle.WrapMode = DataGridViewTriState.True
            Me.dgwLegacyReconciliation.Columns("colLegacyActionResult").DefaultCellStyle.WrapMode = DataGridViewTriState.True
        End If

        ' dgwResult and dgwStockIssues are used without a Nothing check, unlike the optional grids
        ' above.
        dgwStockIssues.AutoGenerateColumns = False

        dgwStockIssues.Columns("colTempQty").DefaultCellStyle.Format = "N2"
        dgwStockIssues.Columns("colMovementQty").DefaultCellStyle.Format = "N2"
        dgwStockIssues.Columns("colDifferenceQty").DefaultCellStyle.Format = "N2"

        dgwStockIssues.Columns("colTempQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgwStockIssues.Columns("colMovementQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgwStockIssues.Columns("colDifferenceQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub

    Private Sub ConfigureDataGridView(grid As DataGridView)
        ' Header back and fore colors only take effect once visual styles for headers are turned
        ' off.
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(37, 84, 86)
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9.75!, FontStyle.Bold)
        grid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        grid.DefaultCellStyle.SelectionBackColor = Color.FromArgb(214, 231, 255)
        grid.DefaultCellStyle.SelectionForeColor = Color.Black
        grid.DefaultCellStyle.Font = New Font("Tahoma", 9.0!, FontStyle.Regular)
        grid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(247, 249, 251)
        grid.GridColor = Color.FromArgb(220, 225, 228)
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog text equals AccessPassword. A cancelled dialog and an
    ''' empty entry both come back as an empty string and fail silently, with no error message.
    ''' </summary>
    Private Function RequestAccess() As Boolean
        Dim enteredPassword As String = ShowPasswordDialog()

        If enteredPassword = String.Empty Then
            Return False
        End If

        If enteredPassword <> AccessPassword Then
            MessageBox.Show("الباسورد غير صحيح.", "رفض الدخول", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds a modal right-to-left prompt in code and returns the typed text, or an empty string
    ''' when the dialog ends any other way than OK.
    ''' </summary>
    Private Function ShowPasswordDialog() As String
        Using passwordForm As New Form()
            Dim lblMessage As New Label()
            Dim txtPassword As New TextBox()
            Dim btnOk As New Button()
            Dim btnCancel As New Button()

            passwordForm.Text = "كلمة المرور"
            passwordForm.StartPosition = FormStartPosition.CenterParent
            passwordForm.FormBorderStyle = FormBorderStyle.FixedDialog
            passwordForm.MaximizeBox = False
            passwordForm.MinimizeBox = False
            passwordForm.ShowInTaskbar = False
            passwordForm.ClientSize = New Size(360, 145)
            passwordForm.RightToLeft = RightToLeft.Yes
            passwordForm.RightToLeftLayout = True

            lblMessage.AutoSize = False
            lblMessage.Text = "اكتب الباسورد لفتح شاشة أوامر SQL ومركز مشاكل الاستوك"
            lblMessage.TextAlign = ContentAlignment.MiddleRight
            lblMessage.SetBounds(20, 18, 320, 24)

            txtPassword.PasswordChar = "*"c
            txtPassword.UseSystemPasswordChar = True
            txtPassword.Font = New Font("Tahoma", 10.0!, FontStyle.Bold)
            txtPassword.SetBounds(20, 52, 320, 28)

            btnOk.Text = "موافق"
            ' Setting DialogResult on a button closes the modal form with that result when the
            ' button is clicked.
            btnOk.DialogResult = DialogResult.OK
            btnOk.SetBounds(188, 96, 72, 30)

            btnCancel.Text = "إلغاء"
            btnCancel.DialogResult = DialogResult.Cancel
            btnCancel.SetBounds(268, 96, 72, 30)

            passwordForm.Controls.Add(lblMessage)
            passwordForm.Controls.Add(txtPassword)
            passwordForm.Controls.Add(btnOk)
            passwordForm.Controls.Add(btnCancel)
            ' AcceptButton and CancelButton map Enter and Esc to OK and Cancel.
            passwordForm.AcceptButton = btnOk
            passwordForm.CancelButton = btnCancel
            passwordForm.ActiveControl = txtPassword

            ' The text is read inside the Using block, before the form and its controls are
            ' disposed.
            If passwordForm.ShowDialog(Me) = DialogResult.OK Then
                Return txtPassword.Text
            End If
        End Using

        Return String.Empty
    End Function

    ''' <summary>
    ''' Turns CRLF into LF so that IsSelectQuery's "SELECT" &amp; vbLf check also matches text typed
    ''' in a Windows text box.
    ''' </summary>
    Private Function NormalizeQueryText(queryText As String) As String
        Return queryText.Replace(ChrW(13) & ChrW(10), ChrW(10)).Trim()
    End Function

    ''' <summary>
    ''' Only three prefixes count as a result-returning query: "SELECT " with a space, "SELECT"
    ''' followed by a line break, and "WITH ". A batch starting any other way, for example with a
    ''' comment or "SELECT" followed by a tab, runs through ExecuteNonQuery and shows no rows.
    ''' </summary>
    Private Function IsSelectQuery(queryText As String) As Boolean
        Dim normalized As String = NormalizeQueryText(queryText).ToUpperInvariant()
        Return normalized.StartsWith("SELECT ") OrElse
               normalized.StartsWith("SELECT" & vbLf) OrElse
               normalized.StartsWith("WITH ")
    End Function

    ''' <summary>
    ''' Splits a script at lines that are exactly GO, ignoring case and surrounding spaces. For
    ''' "SELECT 1\nGO\n\nGO\nUPDATE t SET x=1" it returns two batches, because a segment that is
    ''' blank after trimming is dropped. A GO inside a longer line does not split.
    ''' </summary>
    Private Function SplitBatches(queryText As String) As List(Of String)
        Dim batches As New List(Of String)()
        Dim current As String = String.Empty

        For Each line In queryText.Replace(ChrW(13) & ChrW(10), ChrW(10)).Split(ChrW(10))
            If System.Text.RegularExpressions.Regex.IsMatch(line.Trim(), "^GO$", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                If current.Trim() <> String.Empty Then
                    batches.Add(current.Trim())
                    current = String.Empty
                End If
            Else
                ' Lines are rejoined with CRLF, so each batch keeps its original line layout.
                current &= line & ChrW(13) & ChrW(10)
            End If
        Next

        If current.Trim() <> String.Empty Then
            batches.Add(current.Trim())
        End If

        Return batches
    End Function

    ''' <summary>
    ''' Runs every batch in order on one open connection, without a transaction. If a batch fails,
    ''' the batches before it stay applied and the catch block reports the error.
    ''' </summary>
    Private Sub ExecuteQuery()
        Dim sql As String = txtQuery.Text.Trim()
        If sql = String.Empty Then
            MessageBox.Show("اكتب الاستعلام أولاً.", "تنفيذ SQL", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtQuery.Focus()
            Return
        End If

        If MessageBox.Show("سيتم تنفيذ الاستعلام على قاعدة البيانات الحالية. هل أنت متأكد؟", "تأكيد التنفيذ", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return
        End If

        Dim affectedRows As Integer = 0
        Dim returnedSelect As Boolean = False

        Try
            Using con As New SqlConnection(cs)
                con.Open()

                ' Each SELECT batch replaces dgwResult.DataSource, so only the last SELECT's rows
                ' remain on screen.
                For Each batch In SplitBatches(sql)
                    If IsSelectQuery(batch) Then
                        ' The adapter's command keeps the default timeout; only non-query batches
                        ' get the unlimited timeout set below.
                        Using da As New SqlDataAdapter(batch, con)
                            Dim dt As New DataTable()
                            da.Fill(dt)
                            dgwResult.DataSource = dt
                            lblResult.Text = "تم تنفيذ الاستعلام بنجاح. عدد الصفوف المعروضة: " & dt.Rows.Count.ToString()
                            returnedSelect = True
                        End Using
                    Else
                        Using command As New SqlCommand(batch, con)
                            command.CommandTimeout = 0
                            ' Affected-row counts are summed across all non-query batches.
                            affectedRows += command.ExecuteNonQuery()
                        End Using
                    End If
                Next
            End Using

            ' When any SELECT ran, its row count message stays and the summed affected rows are
            ' not shown.
            If Not returnedSelect Then
                dgwResult.DataSource = Nothing
                lblResult.Text = "تم التنفيذ بنجاح. عدد الصفوف المتأثرة: " & affectedRows.ToString()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "خطأ أثناء التنفيذ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            lblResult.Text = "فشل التنفيذ: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Checks INFORMATION_SCHEMA for the column in a table of that name in any schema. Every
    ''' failure, including a failed connection, returns False, which reads the same as a missing
    ''' column.
    ''' </summary>
    Private Function TableHasColumnLocal(tableName As String, columnName As String) As Boolean
        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@TableName AND COLUMN_NAME=@ColumnName", con)
                    cmd.Parameters.AddWithValue("@TableName", tableName)
                    cmd.Parameters.AddWithValue("@ColumnName", columnName)
                    Return CInt(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns only the WITH part of a statement, ending in the closing parenthesis of MovementAgg,
    ''' so a caller must append a SELECT straight after it. whereClause is inserted as raw SQL after
    ''' WHERE and must use the sm alias.
    ''' </summary>
    Private Function BuildMovementAggregateCte(Optional whereClause As String = "") As String
        Dim fullWhere As String = (If(whereClause, "")).Trim()

        If fullWhere <> "" Then
            fullWhere = "WHERE " & fullWhere
        End If

        ' The running balance for each warehouse/product/trimmed barcode/expiry group is ordered
        ' by date, with MovementID breaking ties. For signed moves +5, -8, +10 the running
        ' balances are 5, -3, 7, giving TempQty 15 (sum of positives), MovementQty 7 (net) and
        ' DifferenceQty -3 (lowest point). The Has* flags are 1 when any row in the group matches.
        Return "
WITH OrderedMoves AS
(
    SELECT
        sm.MovementID,
        CAST(ISNULL(sm.WarehouseID, 0) AS INT) AS WarehouseID,
        LTRIM(RTRIM(ISNULL(sm.WarehouseName, N''))) AS WarehouseName,
        sm.ProductID,
        LTRIM(RTRIM(ISNULL(sm.Barcode, N''))) AS Barcode,
        sm.ExpiryDate,
        CAST(ISNULL(sm.Qty, 0) AS DECIMAL(18,4)) AS Qty,
        CAST(ISNULL(sm.SignedQty, 0) AS DECIMAL(18,4)) AS SignedQty,
        sm.MovementDate,
        LTRIM(RTRIM(ISNULL(sm.ReferenceNo, N''))) AS ReferenceNo,
        sm.ReferenceID,
        sm.MovementType,
        CAST(SUM(CAST(ISNULL(sm.SignedQty, 0) AS DECIMAL(18,4))) OVER (
            PARTITION BY CAST(ISNULL(sm.WarehouseID, 0) AS INT),
                         sm.ProductID,
                         LTRIM(RTRIM(ISNULL(sm.Barcode, N''))),
                         sm.ExpiryDate
            ORDER BY sm.MovementDate, sm.MovementID
            ROWS BETWEEN UNBOUNDED PRECEDING AND CURRENT ROW
        ) AS DECIMAL(18,4)) AS RunningBalance
    FROM dbo.StockMovement sm
    " & fullWhere & "
),
MovementAgg AS
(
    SELECT
        WarehouseID,
        WarehouseName,
        ProductID,
        Barcode,
        ExpiryDate,
        CAST(SUM(CASE WHEN SignedQty > 0 THEN SignedQty ELSE 0 END) AS DECIMAL(18,4)) AS TempQty,
        CAST(SUM(SignedQty) AS DECIMAL(18,4)) AS MovementQty,
        CAST(MIN(RunningBalance) AS DECIMAL(18,4)) AS DifferenceQty,
        COUNT(1) AS MovementCount,
        CAST(MAX(CASE WHEN RunningBalance < 0 THEN 1 ELSE 0 END) AS bit) AS HasNegativeStep,
        CAST(MAX(CASE WHEN ReferenceNo = N'' THEN 1 ELSE 0 END) AS bit) AS HasBlankReference,
        CAST(MAX(CASE WHEN Barcode = N'' THEN 1 ELSE 0 END) AS bit) AS HasBlankBarcode,
        CAST(MAX(CASE WHEN ExpiryDate IS NULL THEN 1 ELSE 0 END) AS bit) AS HasBlankExpiry,
        MAX(MovementDate) AS LastMovementDate
    FROM OrderedMoves
    GROUP BY WarehouseID, WarehouseName, ProductID, Barcode, ExpiryDate
)"
    End Function

    ''' <summary>
    ''' Lists groups whose net is negative or whose running balance ever dropped below zero. Here
    ''' the TempQty column carries the lowest running balance and DifferenceQty carries the
    ''' shortfall of a negative net. With the example above (net 7, low point -3) the group appears
    ''' as a step issue needing manual review, with DifferenceQty 0 and CanSafeRepair 0.
    ''' </summary>
    Private Function BuildStockIssuesQuery() As String
        Return BuildMovementAggregateCte() & "
SELECT
    CASE
        WHEN ISNULL(ma.MovementQty, 0) < 0 THEN N'رصيد حالي سالب'
        ELSE N'هبوط تحت الصفر أثناء التسلسل'
    END AS IssueType,
    CASE
        WHEN ISNULL(ma.MovementQty, 0) < 0 THEN N'متاح'
        ELSE N'مراجعة يدوية'
    END AS SafeRepairState,
    ma.WarehouseID,
    ma.WarehouseName,
    ma.ProductID,
    LTRIM(RTRIM(ISNULL(p.ProductCode, N''))) AS ProductCode,
    LTRIM(RTRIM(ISNULL(p.ProductName, N''))) AS ProductName,
    ma.Barcode,
    ma.ExpiryDate,
    ISNULL(CONVERT(NVARCHAR(10), ma.ExpiryDate, 23), N'') AS ExpiryDateText,
    CAST(ma.DifferenceQty AS DECIMAL(18,4)) AS TempQty,
    CAST(ma.MovementQty AS DECIMAL(18,4)) AS MovementQty,
    CAST(CASE WHEN ma.MovementQty < 0 THEN ABS(ma.MovementQty) ELSE 0 END AS DECIMAL(18,4)) AS DifferenceQty,
    CASE
        WHEN ma.MovementQty < 0 THEN N'يمكن إضافة حركة تسوية موجبة لإرجاع الرصيد الحالي إلى صفر، لكن راجع سبب السالب أولاً.'
        ELSE N'الصافي الحالي ليس سالبًا، لكن التسلسل مرّ على رصيد أقل من صفر ويحتاج مراجعة الحركات حسب التاريخ.'
    END AS SuggestedAction,
    CAST(CASE WHEN ma.MovementQty < 0 THEN 1 ELSE 0 END AS bit) AS CanSafeRepair
FROM MovementAgg ma
LEFT JOIN dbo.Product p ON p.PID = ma.ProductID
WHERE ma.MovementQty < 0
   OR ma.DifferenceQty < 0
ORDER BY LTRIM(RTRIM(ISNULL(p.ProductCode, N''))), ma.WarehouseName, ma.Barcode, ma.ExpiryDate;"
    End Function

    ''' <summary>
    ''' Its two classification columns use different priorities: DifferenceType puts NegativeStep
    ''' second, while RootCauseCode puts it last. A group with a positive net, a dip below zero and
    ''' a blank reference gets DifferenceType NegativeStep but RootCauseCode MissingReference.
    ''' CanAutoRepair is set only when the net is negative.
    ''' </summary>
    Private Function BuildStockComparisonQuery() As String
        Return BuildMovementAggregateCte() & "
SELECT
    CASE
        WHEN ma.MovementQty < 0 THEN N'NegativeBalance'
        WHEN ma.DifferenceQty < 0 THEN N'NegativeStep'
        WHEN ma.HasBlankReference = 1 THEN N'MissingReference'
        WHEN ma.HasBlankBarcode = 1 THEN N'MissingBarcode'
        WHEN ma.HasBlankExpiry = 1 THEN N'MissingExpiry'
        ELSE N'Notice'
    END AS DifferenceType,
    CASE
        WHEN ma.MovementQty < 0 THEN N'NegativeBalance'
        WHEN ma.HasBlankReference = 1 THEN N'MissingReference'
        WHEN ma.HasBlankBarcode = 1 THEN N'MissingBarcode'
        WHEN ma.HasBlankExpiry = 1 THEN N'MissingExpiry'
        WHEN ma.DifferenceQty < 0 THEN N'NegativeStep'
        ELSE N'Notice'
    END AS RootCauseCode,
    N'' AS SafeStep,
    ma.WarehouseID,
    ma.WarehouseName,
    ma.ProductID,
    LTRIM(RTRIM(ISNULL(p.ProductCode, N''))) AS ProductCode,
    LTRIM(RTRIM(ISNULL(p.ProductName, N''))) AS ProductName,
    ma.Barcode,
    ma.ExpiryDate,
    ISNULL(CONVERT(NVARCHAR(10), ma.ExpiryDate, 23), N'') AS ExpiryDateText,
    CAST(ma.TempQty AS DECIMAL(18,4)) AS TempQty,
    CAST(ma.MovementQty AS DECIMAL(18,4)) AS MovementQty,
    CAST(ma.DifferenceQty AS DECIMAL(18,4)) AS DifferenceQty,
    CAST(CASE WHEN ma.MovementQty < 0 THEN 1 ELSE 0 END AS bit) AS CanAutoRepair
FROM MovementAgg ma
LEFT JOIN dbo.Product p ON p.PID = ma.ProductID
WHERE ma.MovementQty < 0
   OR ma.DifferenceQty < 0
   OR ma.HasBlankReference = 1
   OR ma.HasBlankBarcode = 1
   OR ma.HasBlankExpiry = 1
ORDER BY LTRIM(RTRIM(ISNULL(p.ProductCode, N''))), ma.WarehouseName, ma.Barcode, ma.ExpiryDate;"
    End Function

    ''' <summary>
    ''' Builds a script for review rather than running anything. It has a preview SELECT of negative
    ''' groups plus a commented-out INSERT that adds one type-5 movement of ABS(net) per group, so a
    ''' net of -4 gets +4 and ends at 0. The inserted row is dated GETDATE(), so earlier dips in the
    ''' sequence remain.
    ''' </summary>
    Private Function BuildMovementRepairQuery(Optional productId As Integer? = Nothing) As String
        Dim movementFilter As String = String.Empty
        ' The filter is added only for a positive id, and it is built from an integer, so only
        ' digits enter the SQL.
        If productId.HasValue AndAlso productId.Value > 0 Then
            movementFilter = "sm.ProductID = " & productId.Value.ToString()
        End If

        ' Replacing each LF with LF plus "-- " comments out every line of the CTE after the BEGIN
        ' TRANSACTION line, because the CTE text starts with a line break.
        Return "
-- Review this script carefully before running it.
-- It inserts correcting adjustment movements into StockMovement and does not edit or delete old rows.
-- Each inserted row brings the current negative balance back to zero for the affected barcode / expiry / warehouse row.
" & BuildMovementAggregateCte(movementFilter) & "
SELECT
    ma.WarehouseID,
    ma.WarehouseName,
    ma.ProductID,
    LTRIM(RTRIM(ISNULL(p.ProductCode, N''))) AS ProductCode,
    LTRIM(RTRIM(ISNULL(p.ProductName, N''))) AS ProductName,
    ma.Barcode,
    ma.ExpiryDate,
    ma.MovementQty AS CurrentQty,
    ABS(ma.MovementQty) AS RepairQty
FROM MovementAgg ma
LEFT JOIN dbo.Product p ON p.PID = ma.ProductID
WHERE ma.MovementQty < 0
ORDER BY LTRIM(RTRIM(ISNULL(p.ProductCode, N''))), ma.WarehouseName, ma.Barcode, ma.ExpiryDate;

-- Uncomment after backup and review.
-- BEGIN TRANSACTION;" & BuildMovementAggregateCte(movementFilter).Replace(ChrW(10), ChrW(10) & "-- ") & "
-- INSERT INTO dbo.StockMovement
-- (
--     WarehouseID, WarehouseName, ProductID, Barcode, Qty, SignedQty, ExpiryDate,
--     BatchNo, MovementType, AdjustmentReason, MovementDate, ReferenceNo, ReferenceID, UserID, EmployeeID
-- )
-- SELECT
--     NULLIF(ma.WarehouseID, 0),
--     NULLIF(ma.WarehouseName, N''),
--     ma.ProductID,
--     NULLIF(ma.Barcode, N''),
--     ABS(ma.MovementQty),
--     ABS(ma.MovementQty),
--     ma.ExpiryDate,
--     NULL,
--     5,
--     N'SQL Runner negative balance repair',
--     GETDATE(),
--     N'SQLRUNNER-REPAIR',
--     NULL,
--     NULL,
--     NULL
-- FROM MovementAgg ma
-- WHERE ma.MovementQty < 0;
-- COMMIT TRANSACTION;"
    End Function

    Private Function BuildStockDoctorSummaryQuery() As String
        Return BuildMovementAggregateCte("sm.ProductID = @ProductID") & "
SELECT
    ma.WarehouseID,
    ma.WarehouseName,
    ma.ProductID,
    ma.Barcode,
    ma.ExpiryDate,
    CAST(ma.TempQty AS DECIMAL(18,4)) AS TempQty,
    CAST(ma.MovementQty AS DECIMAL(18,4)) AS MovementQty,
    CAST(ma.DifferenceQty AS DECIMAL(18,4)) AS DifferenceQty,
    CAST(ma.HasBlankReference AS bit) AS HasBlankReference,
    CAST(ma.HasBlankBarcode AS bit) AS HasBlankBarcode,
    CAST(ma.HasBlankExpiry AS bit) AS HasBlankExpiry
FROM MovementAgg ma
ORDER BY ma.WarehouseName, ma.Barcode, ma.ExpiryDate"
    End Function

    ''' <summary>
    ''' Lists one product's raw movements. The running balance here is partitioned by trimmed
    ''' barcode and expiry only, across warehouses. When hasMovementExpiry is False, a typed NULL
    ''' stands in for sm.ExpiryDate, so the balance is per barcode alone and the query never
    ''' references that column.
    ''' </summary>
    Private Function BuildStockDoctorMovementsQuery(hasMovementExpiry As Boolean) As String
        Dim expirySelect As String = If(hasMovementExpiry, "sm.ExpiryDate", "CAST(NULL AS date)")

        Return "
SELECT
    sm.MovementID,
    sm.MovementDate,
    CONVERT(NVARCHAR(19), sm.MovementDate, 120) AS MovementDateText,
    CASE sm.MovementType
        WHEN 1 THEN N'بيع'
        WHEN 2 THEN N'مرتجع بيع'
        WHEN 3 THEN N'شراء'
        WHEN 4 THEN N'مرتجع شراء'
        WHEN 5 THEN N'تسوية'
        WHEN 6 THEN N'رصيد افتتاحي'
        WHEN 7 THEN N'تحويل من مخزن'
        WHEN 8 THEN N'تحويل إلى مخزن'
        ELSE N'حركة أخرى'
    END AS MovementTypeText,
    CAST(ISNULL(sm.Qty, 0) AS DECIMAL(18,4)) AS Qty,
    CAST(ISNULL(sm.SignedQty, 0) AS DECIMAL(18,4)) AS SignedQty,
    CAST(SUM(ISNULL(sm.SignedQty, 0)) OVER (
        PARTITION BY LTRIM(RTRIM(ISNULL(sm.Barcode, N''))), " & expirySelect & "
        ORDER BY sm.MovementDate, sm.MovementID
        ROWS BETWEEN UNBOUNDED PRECEDING AND CURRENT ROW
    ) AS DECIMAL(18,4)) AS RunningBalance,
    LTRIM(RTRIM(ISNULL(sm.WarehouseName, N''))) AS WarehouseName,
    LTRIM(RTRIM(ISNULL(sm.Barcode, N''))) AS Barcode,
    " & expirySelect & " AS ExpiryDate,
    LTRIM(RTRIM(ISNULL(sm.ReferenceNo, N''))) AS ReferenceNo,
    ISNULL(sm.ReferenceID, 0) AS ReferenceID
FROM dbo.StockMovement sm
WHERE sm.ProductID = @ProductID
ORDER BY sm.MovementDate, sm.MovementID"
    End Function

    Private Function BuildStockDoctorQueryForSql(productId As Integer) As String
        Return "DECLARE @ProductID INT = " & productId.ToString() & ";" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) &
               BuildStockDoctorSummaryQuery() & ";" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) &
               BuildStockDoctorMovementsQuery(True) & ";"
    End Function

End Class
