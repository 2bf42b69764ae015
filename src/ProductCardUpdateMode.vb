''' <summary>
''' INI [Purchase] ProductCardUpdateMode: 1 ask, 2 invoice only, 3 update the card automatically.
''' </summary>
Public Enum ProductCardUpdateMode
    Ask = 1
    InvoiceOnly = 2
    AutoUpdate = 3
End Enum
