''' <summary>
''' Names the finance movement kinds: generic, supplier payment, customer receipt, general expense.
''' </summary>
Public Enum FinanceMovementPreset
    Generic = 0
    SupplierPayment = 1
    CustomerReceipt = 2
    GeneralExpense = 3
End Enum
