' Manages delivery areas through a grid and a one-area editor, and passes each read and write to
' DeliveryAreaHelper with the connection string cs. On load, the schema is ensured first, then the
' governorate list and the grid are filled, and then the editor is cleared. Selecting a grid row
' copies its cells into the editor. Save validates the editor, saves the area, reloads the grid
' and reselects the saved row by ID. Delete needs a positive ID from txtAreaId and a confirmation.
Imports System.Globalization

Public Class frmDeliveryAreas

    Private Sub frmDeliveryAreas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Runs before LoadGrid so that the area query has its schema in place.
            DeliveryAreaHelper.EnsureDeliveryAreaSchema(cs)
            LoadGovernorates()
            LoadGrid()
            ResetEditor()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "المناطق", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub LoadGovernorates()
        cmbGovernorate.Items.Clear()

        For Each governorateName In DeliveryAreaHelper.GetGovernorateNames()
            cmbGovernorate.Items.Add(governorateName)
        Next

        ' Items.Clear leaves SelectedIndex at -1, so after a reload the first governorate is
        ' picked whenever the list is not empty.
        If cmbGovernorate.Items.Count > 0 AndAlso cmbGovernorate.SelectedIndex < 0 Then
            cmbGovernorate.SelectedIndex = 0
        End If
    End Sub

    Private Sub LoadGrid()
        dgw.Rows.Clear()

        For Each areaItem In DeliveryAreaHelper.GetDeliveryAreas(cs)
            ' Rows.Add fills cells by column position, so this order must match the columns that
            ' SelectionChanged later reads by name. The charge is formatted with "0.##", so 10
            ' shows as "10", 12.5 as "12.5" and 3.456 as "3.46".
            dgw.Rows.Add(New Object() {
                areaItem.AreaID,
                areaItem.AreaName,
                areaItem.GovernorateName,
                areaItem.DeliveryCharge.ToString("0.##", CultureInfo.InvariantCulture)
            })
        Next
    End Sub

    Private Sub ResetEditor()
        txtAreaId.Text = ""
        txtAreaName.Text = ""
        txtDeliveryCharge.Text = "0"

        If cmbGovernorate.Items.Count > 0 Then
            cmbGovernorate.SelectedIndex = 0
        Else
            cmbGovernorate.Text = ""
        End If

        ' Focus goes to the area name, the first field that BuildCurrentArea validates.
        txtAreaName.Focus()
    End Sub

    Private Function ParseDecimalValue(value As String) As Decimal
        Dim decimalValue As Decimal

        ' The current culture is tried first and the invariant culture second, so both "1,5" under
        ' a comma-decimal culture and "1.5" are accepted. The current-culture attempt does not allow
        ' group separators, so a point is never taken as one there. Both attempts allow currency
        ' symbols and "(5)" as -5, which is rejected below.
        If Decimal.TryParse(If(value, "").Trim(), NumberStyles.Any And Not NumberStyles.AllowThousands, CultureInfo.CurrentCulture, decimalValue) Then
            Return decimalValue
        End If

        If Decimal.TryParse(If(value, "").Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, decimalValue) Then
            Return decimalValue
        End If

        ' Val reads only a leading number, so "12abc" becomes 12 and "abc" becomes 0. Text that
        ' cannot be parsed therefore saves as a zero charge rather than raising an error.
        Return CDec(Val(value))
    End Function

    Private Function BuildCurrentArea() As DeliveryAreaInfo
        Dim areaName = If(txtAreaName.Text, "").Trim()
        Dim governorateName = If(cmbGovernorate.Text, "").Trim()

        If areaName = "" Then
            Throw New InvalidOperationException("الرجاء إدخال اسم المنطقة.")
        End If

        If governorateName = "" Then
            Throw New InvalidOperationException("الرجاء اختيار المحافظة.")
        End If

        Dim deliveryCharge = ParseDecimalValue(txtDeliveryCharge.Text)
        If deliveryCharge < 0 Then
            Throw New InvalidOperationException("قيمة التوصيل يجب أن تكون صفر أو أكبر.")
        End If

        ' Val turns an empty or non-numeric ID box into AreaID 0.
        Return New DeliveryAreaInfo() With {
            .AreaID = CInt(Val(txtAreaId.Text)),
            .AreaName = areaName,
            .GovernorateName = governorateName,
            .DeliveryCharge = deliveryCharge
        }
    End Function

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ResetEditor()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            Dim areaItem = BuildCurrentArea()
            DeliveryAreaHelper.SaveDeliveryArea(cs, areaItem)
            LoadGrid()
            ' An AreaID of 0 or below selects no row, so a new area is highlighted only if its ID
            ' is set on areaItem by then.
            SelectGridRowByAreaId(areaItem.AreaID)
            MessageBox.Show("تم حفظ المنطقة بنجاح.", "المناطق", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "المناطق", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' An empty ID box gives 0 here, which shows the "choose an area" warning instead of
        ' calling the helper.
        Dim areaId = CInt(Val(txtAreaId.Text))
        If areaId <= 0 Then
            MessageBox.Show("الرجاء اختيار منطقة للحذف.", "المناطق", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If MessageBox.Show("هل تريد حذف المنطقة المحددة؟", "المناطق", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Exit Sub
        End If

        Try
            DeliveryAreaHelper.DeleteDeliveryArea(cs, areaId)
            LoadGrid()
            ' The editor still holds the deleted area's ID, so it is cleared to stop a later Save
            ' or Delete from reusing that ID.
            ResetEditor()
            MessageBox.Show("تم حذف المنطقة بنجاح.", "المناطق", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "المناطق", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub dgw_SelectionChanged(sender As Object, e As EventArgs) Handles dgw.SelectionChanged
        If dgw.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        Dim currentRow = dgw.SelectedRows(0)
        ' Convert.ToString turns a Nothing cell value into "", so an empty cell clears the
        ' matching editor field.
        txtAreaId.Text = Convert.ToString(currentRow.Cells("colAreaId").Value).Trim()
        txtAreaName.Text = Convert.ToString(currentRow.Cells("colAreaName").Value).Trim()
        ' The governorate is set through Text rather than SelectedIndex, so a name that is not in
        ' the list still appears and is what BuildCurrentArea reads.
        cmbGovernorate.Text = Convert.ToString(currentRow.Cells("colGovernorate").Value).Trim()
        txtDeliveryCharge.Text = Convert.ToString(currentRow.Cells("colDeliveryCharge").Value).Trim()
    End Sub

    Private Sub SelectGridRowByAreaId(areaId As Integer)
        If areaId <= 0 Then
            Exit Sub
        End If

        For Each currentRow As DataGridViewRow In dgw.Rows
            ' Cell values are compared through Val, so the "colAreaId" cell's text or number both
            ' match the integer ID.
            If CInt(Val(currentRow.Cells("colAreaId").Value)) = areaId Then
                currentRow.Selected = True
                ' Setting CurrentCell also moves the grid's focus to this row and scrolls it into
                ' view.
                dgw.CurrentCell = currentRow.Cells("colAreaName")
                Exit For
            End If
        Next
    End Sub

End Class
