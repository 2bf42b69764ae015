' Builds and reads a location scope selector that lets a screen choose head office only, head
' office plus all branches, all branches, or one branch, then turns that choice into a SQL filter
' and grid row checks. There are two paths. AddBranchScopeToWarehouseCombo appends scope rows to
' an existing DataTable-bound warehouse combo, and GetBranchScopeFromWarehouseCombo reads it using
' the branch id set the first call returned. CreateBranchScopeCombo or CreateBranchScopeComboAt
' builds a standalone combo of ScopeItem objects, which GetBranchScope reads. Both paths add
' anything only when GetBranchTargetsForScope returns targets. The grid helpers recognise branch
' rows by a Tag marker or a marker column and stop actions on them.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Module BranchScopeHelper

    ''' <summary>
    ''' Both combo kinds use these negative ids for the two aggregate choices, and id 0 means head
    ''' office in the standalone combo, so any other id is read as a single branch.
    ''' </summary>
    Public Const BranchScopeHqAndBranchesId As Integer = -2
    Public Const BranchScopeAllBranchesId As Integer = -1
    ''' <summary>
    ''' Serves both as the string stored in a row's Tag and as the name of an optional boolean
    ''' column in the grid or its bound table.
    ''' </summary>
    Public Const BranchRowMarker As String = "IsBranchRow"

    Public Enum BranchScopeKind
        HqOnly
        HqAndBranches
        BranchesOnly
    End Enum

    Private Class ScopeItem
        Public Property Id As Integer
        Public Property Text As String = ""
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' A new instance is HqOnly with BranchId 0, and every reader returns exactly that when its
    ''' input is missing or unrecognised.
    ''' </summary>
    Public Class BranchScope
        Public Property Kind As BranchScopeKind = BranchScopeKind.HqOnly
        Public Property BranchId As Integer
        ''' <summary>
        ''' True for HqOnly and HqAndBranches, and false only for BranchesOnly.
        ''' </summary>
        Public ReadOnly Property IncludesHq As Boolean
            Get
                Return Kind <> BranchScopeKind.BranchesOnly
            End Get
        End Property
        Public ReadOnly Property IncludesBranches As Boolean
            Get
                Return Kind <> BranchScopeKind.HqOnly
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Returns an empty list when the database is not the master node, when there are no
    ''' replication targets, or when any step throws, because the Catch swallows everything. The two
    ''' schema calls run only once targets are known to exist.
    ''' </summary>
    Private Function GetBranchTargetsForScope(connectionString As String) As List(Of ExternalWarehouseSyncTarget)
        Try
            ' Storefronts are read-only mirrors — never add branch-doc scope (or seed that cascade to branches).
            If Not BranchSyncHelper.IsCurrentDatabaseMasterNode(connectionString) Then Return New List(Of ExternalWarehouseSyncTarget)
            Dim targets = BranchSyncHelper.GetExternalReplicationTargets(connectionString)
            If targets.Count = 0 Then Return targets
            BranchOperationalSyncHelper.EnsureBranchOperationalSyncSchema(connectionString, False)
            BranchDocumentRepHelper.EnsureBranchDocRepSchema(connectionString)
            Return targets
        Catch
            Return New List(Of ExternalWarehouseSyncTarget)
        End Try
    End Function

    ''' <summary>
    ''' Expects the combo to be bound to a DataTable whose first column holds the id and whose
    ''' second holds the text, because Rows.Add fills values by position. The returned set is what
    ''' GetBranchScopeFromWarehouseCombo later needs. Calling this twice appends the scope rows
    ''' again.
    ''' </summary>
    Public Function AddBranchScopeToWarehouseCombo(combo As ComboBox, connectionString As String) As HashSet(Of Integer)
        Dim branchIds As New HashSet(Of Integer)()
        If combo Is Nothing Then Return branchIds
        Dim table = TryCast(combo.DataSource, DataTable)
        If table Is Nothing Then Return branchIds
        Dim targets = GetBranchTargetsForScope(connectionString)
        If targets.Count = 0 Then Return branchIds
        table.Rows.Add(BranchScopeHqAndBranchesId, "الإدارة + كل الفروع")
        table.Rows.Add(BranchScopeAllBranchesId, "كل الفروع")
        ' Each branch id goes into the set as well as the table, so that selecting that row later
        ' can be told apart from an ordinary warehouse row.
        For Each t In targets
            branchIds.Add(t.WarehouseID)
            table.Rows.Add(t.WarehouseID, "فرع: " & t.WarehouseName)
        Next
        Return branchIds
    End Function

    ''' <summary>
    ''' Example: if the selected WarehouseID is 5 and 5 is in branchIds, the result is BranchesOnly
    ''' with BranchId 5. If the id is 3 and 3 is not in the set, it is an ordinary warehouse, so the
    ''' default HqOnly scope is returned.
    ''' </summary>
    Public Function GetBranchScopeFromWarehouseCombo(combo As ComboBox, branchIds As HashSet(Of Integer)) As BranchScope
        Dim scope As New BranchScope()
        If combo Is Nothing OrElse branchIds Is Nothing OrElse branchIds.Count = 0 Then Return scope
        Dim drv = TryCast(combo.SelectedItem, DataRowView)
        If drv Is Nothing OrElse Not drv.Row.Table.Columns.Contains("WarehouseID") Then Return scope
        ' Val returns 0 for non-numeric text, which matches no branch and leaves the scope at
        ' HqOnly.
        Dim id As Integer = CInt(Val(drv("WarehouseID")))
        If id = BranchScopeHqAndBranchesId Then
            scope.Kind = BranchScopeKind.HqAndBranches
        ElseIf id = BranchScopeAllBranchesId Then
            scope.Kind = BranchScopeKind.BranchesOnly
        ElseIf branchIds.Contains(id) Then
            scope.Kind = BranchScopeKind.BranchesOnly
            scope.BranchId = id
        End If
        Return scope
    End Function

    ''' <summary>
    ''' Returns Nothing when the anchor has no parent or there are no branch targets, so callers
    ''' must check the result before using it.
    ''' </summary>
    Public Function CreateBranchScopeCombo(anchor As Control, connectionString As String, Optional onChanged As EventHandler = Nothing) As ComboBox
        If anchor Is Nothing OrElse anchor.Parent Is Nothing Then Return Nothing
        Dim combo = NewBranchScopeCombo(connectionString, anchor.Font)
        If combo Is Nothing Then Return Nothing
        Dim label As New Label() With {
            .Text = "المكان:",
            .AutoSize = True,
            .Font = anchor.Font,
            .BackColor = Color.Transparent,
            .ForeColor = anchor.ForeColor
        }
        PlaceNextTo(anchor, label, combo)
        ' The handler is attached after NewBranchScopeCombo has already set SelectedIndex to 0, so
        ' the initial selection does not raise it.
        If onChanged IsNot Nothing Then AddHandler combo.SelectedIndexChanged, onChanged
        Return combo
    End Function

    ''' <summary> يلاقي مكان حر جنب الـ anchor ـ يجرب كل الجهات (يسار، يمين، صف تحت) ويبعد عن أي كنترول فيها. </summary>
    Private Sub PlaceNextTo(anchor As Control, label As Label, combo As ComboBox)
        Dim parent As Control = anchor.Parent
        ' The 4 pixels of padding keep the measured label text from touching its edges.
        Dim lblW As Integer = TextRenderer.MeasureText(label.Text, label.Font).Width + 4
        Dim totalW As Integer = combo.Width + 6 + lblW
        Dim totalH As Integer = Math.Max(combo.PreferredHeight, anchor.Height)
        Dim candidates As New List(Of Point)
        Dim x As Integer
        ' Collects left-side positions, starting 12 pixels left of the anchor and stepping 20
        ' pixels farther left until x drops below 4. Example: with Left at 400 and totalW at 246,
        ' x runs 142, 122 and so on down to 22.
        x = anchor.Left - totalW - 12
        Do While x >= 4
            candidates.Add(New Point(x, anchor.Top))
            x -= 20
        Loop
        ' Right-side positions run the same way, starting 12 pixels past the anchor and stopping
        ' where the block would come within 4 pixels of the parent's right edge.
        x = anchor.Right + 12
        Do While x <= parent.ClientSize.Width - totalW - 4
            candidates.Add(New Point(x, anchor.Top))
            x += 20
        Loop
        ' A row under the anchor, right-aligned with it, is always added last. It is also the
        ' default position if every candidate overlaps something.
        candidates.Add(New Point(Math.Max(4, anchor.Right - totalW), anchor.Bottom + 6))
        Dim chosen As Point = candidates(candidates.Count - 1)
        ' Candidates are tried in order, so the nearest free spot on the left wins, then one on
        ' the right, then the row below. Only visible controls count as obstacles, and the new
        ' label and combo are not in Controls yet.
        For Each p In candidates
            Dim rect As New Rectangle(p.X, p.Y, totalW, totalH)
            Dim free As Boolean = True
            For Each ctrl As Control In parent.Controls
                If ctrl.Visible AndAlso ctrl.Bounds.IntersectsWith(rect) Then free = False : Exit For
            Next
            If free Then chosen = p : Exit For
        Next
        ' The label sits to the right of the combo and is vertically centred on it. Example: a
        ' combo PreferredHeight of 24 and a label PreferredHeight of 16 give an offset of 4.
        label.Location = New Point(chosen.X + combo.Width + 6, chosen.Y + Math.Max(0, (combo.PreferredHeight - label.PreferredHeight) \ 2))
        combo.Location = chosen
        parent.Controls.Add(combo)
        parent.Controls.Add(label)
        ' Bringing both to the front keeps them visible even when the fallback position overlaps
        ' other controls.
        combo.BringToFront()
        label.BringToFront()
    End Sub

    ''' <summary> يعمل كومبو المكان ويحطه في مكان محدّد على شاشة (مش بجنب كنترول). </summary>
    Public Function CreateBranchScopeComboAt(host As Control, location As Point, connectionString As String,
                                             labelColor As Color, Optional onChanged As EventHandler = Nothing) As ComboBox
        If host Is Nothing Then Return Nothing
        ' Unlike CreateBranchScopeCombo, this uses a fixed bold Tahoma font instead of one taken
        ' from the host, and the label copies the combo's font.
        Dim combo = NewBranchScopeCombo(connectionString, New Font("Tahoma", 10.0!, FontStyle.Bold))
        If combo Is Nothing Then Return Nothing
        Dim label As New Label() With {
            .Text = "المكان:",
            .AutoSize = True,
            .Font = combo.Font,
            .BackColor = Color.Transparent,
            .ForeColor = labelColor
        }
        combo.Location = location
        label.Location = New Point(location.X + combo.Width + 6, location.Y + Math.Max(0, (combo.PreferredHeight - label.PreferredHeight) \ 2))
        host.Controls.Add(combo)
        host.Controls.Add(label)
        combo.BringToFront()
        label.BringToFront()
        If onChanged IsNot Nothing Then AddHandler combo.SelectedIndexChanged, onChanged
        Return combo
    End Function

    ''' <summary>
    ''' Shared by both create functions, so either one returns Nothing whenever there are no
    ''' targets.
    ''' </summary>
    Private Function NewBranchScopeCombo(connectionString As String, font As Font) As ComboBox
        Dim targets = GetBranchTargetsForScope(connectionString)
        If targets.Count = 0 Then Return Nothing
        Dim combo As New ComboBox() With {
            .DropDownStyle = ComboBoxStyle.DropDownList,
            .Width = 190,
            .Font = font,
            .RightToLeft = RightToLeft.Yes
        }
        ' Id 0 is the head office choice, which GetBranchScope maps to the default HqOnly scope.
        combo.Items.Add(New ScopeItem() With {.Id = 0, .Text = "الإدارة"})
        combo.Items.Add(New ScopeItem() With {.Id = BranchScopeHqAndBranchesId, .Text = "الإدارة + كل الفروع"})
        combo.Items.Add(New ScopeItem() With {.Id = BranchScopeAllBranchesId, .Text = "كل الفروع"})
        For Each t In targets
            combo.Items.Add(New ScopeItem() With {.Id = t.WarehouseID, .Text = "فرع: " & t.WarehouseName})
        Next
        combo.SelectedIndex = 0
        Return combo
    End Function

    ''' <summary>
    ''' Any ScopeItem id other than 0 and the two sentinels becomes BranchesOnly for that branch,
    ''' without being checked against the current targets.
    ''' </summary>
    Public Function GetBranchScope(combo As ComboBox) As BranchScope
        Dim scope As New BranchScope()
        If combo Is Nothing Then Return scope
        Dim item = TryCast(combo.SelectedItem, ScopeItem)
        If item Is Nothing OrElse item.Id = 0 Then Return scope
        If item.Id = BranchScopeHqAndBranchesId Then
            scope.Kind = BranchScopeKind.HqAndBranches
        ElseIf item.Id = BranchScopeAllBranchesId Then
            scope.Kind = BranchScopeKind.BranchesOnly
        Else
            scope.Kind = BranchScopeKind.BranchesOnly
            scope.BranchId = item.Id
        End If
        Return scope
    End Function

    Public Function BranchScopeCondition(scope As BranchScope, column As String, command As SqlCommand) As String
        If scope Is Nothing OrElse scope.BranchId <= 0 Then Return ""
        ' If @BranchID already exists on the command, its existing value is kept and the condition
        ' text is still returned.
        If Not command.Parameters.Contains("@BranchID") Then
            command.Parameters.AddWithValue("@BranchID", scope.BranchId)
        End If
        Return $" AND {column} = @BranchID"
    End Function

    Public Sub MarkBranchRow(row As DataGridViewRow)
        If row IsNot Nothing Then row.Tag = BranchRowMarker
    End Sub

    ''' <summary>
    ''' Checks in order, stopping at the first source that exists: the Tag marker, then a grid
    ''' column, then a column in the bound DataRowView.
    ''' </summary>
    Public Function IsBranchRow(row As DataGridViewRow) As Boolean
        If row Is Nothing Then Return False
        If TypeOf row.Tag Is String AndAlso CStr(row.Tag) = BranchRowMarker Then Return True
        If row.DataGridView IsNot Nothing AndAlso row.DataGridView.Columns.Contains(BranchRowMarker) Then
            Dim v = row.Cells(BranchRowMarker).Value
            Return v IsNot Nothing AndAlso v IsNot DBNull.Value AndAlso Convert.ToBoolean(v)
        End If
        Dim drv = TryCast(row.DataBoundItem, DataRowView)
        If drv IsNot Nothing AndAlso drv.Row.Table.Columns.Contains(BranchRowMarker) Then
            Dim v = drv(BranchRowMarker)
            Return v IsNot Nothing AndAlso v IsNot DBNull.Value AndAlso Convert.ToBoolean(v)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only the first selected row is checked. A True result means a message was shown and the
    ''' caller should abandon the action.
    ''' </summary>
    Public Function BlockBranchRowAction(grid As DataGridView) As Boolean
        If grid Is Nothing OrElse grid.SelectedRows.Count = 0 Then Return False
        If Not IsBranchRow(grid.SelectedRows(0)) Then Return False
        MessageBox.Show("مستندات الفروع للعرض فقط هنا. الفتح والتعديل والطباعة تتعمل من شاشة الفرع نفسه.",
                        "مستندات الفروع", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True
    End Function

    Public Sub SortMixedRowsByDate(grid As DataGridView, dateColumnIndex As Integer, descending As Boolean)
        ' Any exception from Sort is swallowed, which leaves the rows in their current order.
        Try
            If grid Is Nothing OrElse dateColumnIndex < 0 OrElse dateColumnIndex >= grid.Columns.Count Then Return
            grid.Sort(grid.Columns(dateColumnIndex), If(descending, ListSortDirection.Descending, ListSortDirection.Ascending))
        Catch
        End Try
    End Sub

    Public Sub HideBranchMarkerColumn(grid As DataGridView)
        If grid Is Nothing Then Return
        If grid.Columns.Contains(BranchRowMarker) Then grid.Columns(BranchRowMarker).Visible = False
    End Sub

End Module
