''' <summary>
''' Stored in Company.SalesSuspendMode: 0 suspends delivery invoices only, 1 every invoice but
''' credit ones.
''' </summary>
Public Enum SalesSuspendMode
    DeliveryOnly = 0
    AllExceptCredit = 1
End Enum
