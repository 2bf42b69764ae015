''' <summary>
''' INI [Sales] ProductLookupSearchMode: 0 starts with, 1 contains.
''' </summary>
Public Enum ProductLookupSearchMode
    StartsWith = 0
    ContainsAll = 1
End Enum
