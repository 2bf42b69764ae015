''' <summary>
''' Stored in FinanceAccount.AccountType and the FinanceAccountType columns of payments and
''' returns; the SQL spells these values out as literals (0 safe, 1 POS point, 2 bank, 3 wallet,
''' 4 foreign-currency drawer).
''' </summary>
Public Enum FinanceAccountType
    Safe = 0
    PosPoint = 1
    Bank = 2
    EWallet = 3
    CurrencyCash = 4
End Enum
