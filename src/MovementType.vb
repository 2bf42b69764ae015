''' <summary>
''' StockMovement.MovementType codes of the four document kinds the item movement screen joins;
''' they equal StockMovementHelper.StockMovementType.
''' </summary>
Public Enum MovementType
    Sale = 1
    [Return] = 2
    Purchase = 3
    PurchaseReturn = 4
End Enum
