''' <summary>
''' Chooses whether a finance movement report lists indirect or direct movements only.
''' </summary>
Public Enum FinanceMovementReportMode
    IndirectOnly = 0
    DirectOnly = 1
End Enum
