Namespace Global.Codna.Services

    ''' <summary>
    ''' Where this install stands for the Codna Drug subscription: a branch receives it from the main
    ''' branch through the master-data sync, so only the main branch joins.
    ''' </summary>
    Public NotInheritable Class DriveControlService
        Private Sub New()
        End Sub

        ''' <summary>
        ''' True on a branch, which is served by a parent. Any database not detected as a branch,
        ''' and a failed check, count as the main branch (BranchScopeHelper's rule).
        ''' </summary>
        Public Shared Function IsParentBranch(connectionString As String) As Boolean
            Try
                Return Not Sales_and_Inventory_System.BranchSyncHelper.IsCurrentDatabaseMasterNode(connectionString)
            Catch
                Return False
            End Try
        End Function

        ''' <summary>The pharmacy's own details that prefill the join request.</summary>
        Public Shared Function PendingProfile(connectionString As String) As Sales_and_Inventory_System.FenvizoCatalogAccess.PharmacyProfile
            Return Sales_and_Inventory_System.FenvizoCatalogAccess.ReadPharmacyProfile(connectionString)
        End Function
    End Class

End Namespace
