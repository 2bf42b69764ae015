''' <summary>
''' Stored in Company.TalbatExclusionMode: 0 excludes by category, 1 by listed products.
''' </summary>
Public Enum TalbatExclusionMode
    Category = 0
    SpecificProducts = 1
End Enum
