''' <summary>
''' Shift-close details: the drawer breakdown of one shift as PosShiftHelper lays it out, opened
''' from frmPosShiftClose and frmPosShiftReport. Double-clicking a movement that has source rows
''' lists them in frmPosShiftMovementDetails.
''' </summary>
Public Class frmPosShiftCloseDetails
    Inherits Form

    ''' <summary>
    ''' Never Nothing once the constructor has run, so Load and the grid handlers read its fields
    ''' without checks.
    ''' </summary>
    Private ReadOnly _summary As PosShiftHelper.PosShiftSummary

    Private headerLabel As Label
    Private dgvBreakdown As DataGridView
    Private lblHint As Label
    Private btnClose As Button

    Public Sub New(summary As PosShiftHelper.PosShiftSummary)
        ' A Nothing summary becomes an empty PosShiftSummary, so the form still opens and asks the
        ' helper for rows instead of failing in Load.
        _summary = If(summary, New PosShiftHelper.PosShiftSummary())
        InitializeUi()
    End Sub

    Private Sub InitializeUi()
        SuspendLayout()
        ' Scaling follows the font, so the fixed pixel positions below are adjusted when the
        ' system font size differs from the one they were laid out for.
        AutoScaleDimensions = New SizeF(10.0!, 19.0!)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.Gainsboro
        ClientSize = New Size(620, 640)
        Font = New Font("Tahoma", 9.75!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ' With RightToLeftLayout on, the X coordinates below are measured from the right edge,
        ' mirroring the whole dialog.
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "تفاصيل تسليم الدرج"

        headerLabel = New Label With {
            .BackColor = Color.DarkSlateGray,
            .ForeColor = Color.White,
            .Location = New Point(16, 16),
            .Size = New Size(588, 56),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        dgvBreakdown = New DataGridView With {
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
            .BackgroundColor = Color.White,
            .BorderStyle = BorderStyle.Fixed3D,
            .Location = New Point(16, 82),
            .MultiSelect = False,
            .ReadOnly = True,
            .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .Size = New Size(588, 480)
        }

        lblHint = New Label With {
            .ForeColor = Color.RoyalBlue,
            .Location = New Point(16, 568),
            .Size = New Size(588, 24),
            .Text = "انقر نقرًا مزدوجًا على الحركة لعرض تفاصيلها.",
            .TextAlign = ContentAlignment.MiddleCenter
        }

        btnClose = New Button With {
            .Location = New Point(248, 598),
            .Size = New Size(124, 30),
            .Text = "إغلاق"
        }
        Controls.Add(btnClose)
        Controls.Add(lblHint)
        Controls.Add(dgvBreakdown)
        Controls.Add(headerLabel)

        ' All handlers are attached in code. Load fills the grid after the constructor, so the
        ' summary is already set when the header and rows are built.
        AddHandler Load, AddressOf frmPosShiftCloseDetails_Load
        AddHandler dgvBreakdown.CellFormatting, AddressOf dgvBreakdown_CellFormatting
        AddHandler dgvBreakdown.CellDoubleClick, AddressOf dgvBreakdown_CellDoubleClick
        AddHandler btnClose.Click, Sub(sender, e) Close()
        ResumeLayout(False)
    End Sub

    Private Sub frmPosShiftCloseDetails_Load(sender As Object, e As EventArgs)
        ' The opening time appears on a second header line only when OpenedAt is not
        ' Date.MinValue. The closing time is added only when ClosedAt has a value. If OpenedAt is
        ' unset but ClosedAt is set, the closing part stays on the first line.
        headerLabel.Text = "شيفت رقم " & _summary.ShiftID.ToString() & " - " & _summary.CashPointName &
            If(_summary.OpenedAt <> Date.MinValue, vbCrLf & "من " & _summary.OpenedAt.ToString("dd/MM/yyyy hh:mm tt"), "") &
            If(_summary.ClosedAt.HasValue, " إلى " & _summary.ClosedAt.Value.ToString("dd/MM/yyyy hh:mm tt"), "")

        ' The bound rows must expose columns named Movement and Amount; the lookups by name below
        ' depend on them.
        dgvBreakdown.DataSource = PosShiftHelper.GetPosShiftBreakdownRows(_summary)
        dgvBreakdown.Columns("Movement").HeaderText = "الحركة"
        dgvBreakdown.Columns("Amount").HeaderText = "المبلغ"
        dgvBreakdown.Columns("Amount").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        ' Sorting is turned off so the rows keep the order the helper returned, with separators
        ' and totals staying where it placed them.
        For Each column As DataGridViewColumn In dgvBreakdown.Columns
            column.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub

    ''' <summary>
    ''' Returns an empty string for any index outside the rows, such as -1 for header cells, so
    ''' callers pass "" to the helper tests instead of raising an exception.
    ''' </summary>
    Private Function MovementAt(rowIndex As Integer) As String
        If rowIndex < 0 OrElse rowIndex >= dgvBreakdown.Rows.Count Then Return ""
        Return Convert.ToString(dgvBreakdown.Rows(rowIndex).Cells("Movement").Value)
    End Function

    ''' <summary>
    ''' Each cell is styled from its row's movement text, so the whole row gets the same look. The
    ''' tests run in order, so a separator is never shown as a total or as drillable.
    ''' </summary>
    Private Sub dgvBreakdown_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        Dim movement As String = MovementAt(e.RowIndex)
        If PosShiftHelper.IsPosShiftBreakdownMovementSeparator(movement) Then
            e.CellStyle.ForeColor = Color.Gray
        ElseIf PosShiftHelper.IsPosShiftBreakdownMovementHighlightedTotal(movement) Then
            e.CellStyle.BackColor = Color.LightSteelBlue
        ElseIf PosShiftHelper.IsPosShiftBreakdownMovementDrillable(movement) Then
            e.CellStyle.ForeColor = Color.RoyalBlue
        End If
    End Sub

    Private Sub dgvBreakdown_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
        Dim movement As String = MovementAt(e.RowIndex)
        ' Header clicks and rows without source details do nothing.
        If Not PosShiftHelper.IsPosShiftBreakdownMovementDrillable(movement) Then Return

        Dim details As DataTable
        ' The Finally block restores the cursor even when loading fails. On an error, the message
        ' is shown and no details window opens.
        Try
            Cursor = Cursors.WaitCursor
            details = PosShiftHelper.GetPosShiftBreakdownDetailTable(cs, _summary, movement)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            Cursor = Cursors.Default
        End Try

        ' The window title is derived from the movement text. Using disposes the modal window once
        ' it is closed.
        Using frm As New frmPosShiftMovementDetails(PosShiftHelper.GetPosShiftBreakdownDetailTitleFromMovement(movement), details)
            frm.ShowDialog(Me)
        End Using
    End Sub
End Class
