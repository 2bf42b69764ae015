''' <summary>
''' The accounting reports screen casts its tab index to this enum, so the values follow the tab
''' order. Every kind from SegmentProfitability on is loaded by AccountingExtendedReportsHelper.
''' </summary>
Public Enum JournalReportKind
    TrialBalance = 0
    GeneralLedger = 1
    IncomeStatement = 2
    BalanceSheet = 3
    SegmentProfitability = 4
    JournalBook = 4
    CashMovement = 5
    EquityChanges = 6
    PostingStatus = 7
End Enum
