''' <summary>
''' INI [ProductLookup] stock filters: 0 all products, 1 with stock only, 2 without stock only.
''' </summary>
Public Enum ProductLookupDefaultStockFilterOption
    All = 0
    InStockOnly = 1
    OutOfStockOnly = 2
End Enum
