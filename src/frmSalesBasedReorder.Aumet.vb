Partial Public Class frmSalesBasedReorder

    Private Sub HideAumetProgress()
        If aumetProgressPanel IsNot Nothing Then aumetProgressPanel.Visible = False
    End Sub

    ''' <summary>Orders may have changed in the history window: tracking and row colours again.</summary>
    Private Sub RefreshVisibleGridState(sender As Object, e As EventArgs)
        ApplyAumetTracking()
        ApplyRowView()
    End Sub

    ''' <summary>A reset forgets the quantities the user typed, so a new search shows the computed ones.</summary>
    Private Sub ClearEditedRequiredQuantities()
        editedRequiredQty.Clear()
    End Sub

End Class
