' Adds a scan-term helper, a starting unit level on each audit row's state, and enums for periodic
' audit status and duplicate audit rows to the docked periodic inventory form.
Partial Public Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Partial Private Class AuditRowState
        Public Property InitialUnitLevel As Integer
    End Class

#Region "Periodic Inventory Count (OnHand Closing)"

#Region "Scanner Lookup"
    ''' <summary>
    ''' Yields the trimmed term, then, if its first two characters match, the term without its first
    ''' character; "00123" yields "00123" then "0123". Nothing, empty or blank input yields nothing.
    ''' </summary>
    Private Iterator Function GetScannerLookupCandidates(ByVal scanTerm As String) As IEnumerable(Of String)
        Dim normalizedScanTerm = If(scanTerm, String.Empty).Trim()
        If normalizedScanTerm = String.Empty Then
            Return
        End If

        Yield normalizedScanTerm

        ' A one-character term is skipped by the length check, so indexing position 1 never fails.
        If normalizedScanTerm.Length > 1 AndAlso normalizedScanTerm(0) = normalizedScanTerm(1) Then
            Yield normalizedScanTerm.Substring(1)
        End If
    End Function

    Private Enum PeriodicAuditStatus
        FinalSaved = 0
        Suspended = 1
        Incomplete = 2
    End Enum
#End Region

#Region "PART 1: Module-Level Declarations, Form State & Enums"
    Private Enum DuplicateAuditRowAction
        FocusExisting = 0
        AddNew = 1
        IgnoreNew = 2
    End Enum
#End Region

#End Region

End Class
