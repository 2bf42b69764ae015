''' <summary>
''' مورد على منصة أوميت.
''' </summary>
Public Class PlatformSupplier
    ''' <summary>
    ''' Strings start as "" so that ToString and callers never meet Nothing. Id stays 0.
    ''' </summary>
    Public Sub New()
        Code = ""
        Name = ""
        Address = ""
        ContactNo = ""
    End Sub

    Public Property Id As Integer
    Public Property Code As String
    Public Property Name As String
    Public Property Address As String
    Public Property ContactNo As String

    Public Overrides Function ToString() As String
        ' An empty Code gives just the name. Name "X" with Code "12" gives "X (12)".
        Return If(Code = "", Name, Name & " (" & Code & ")")
    End Function
End Class


''' <summary>
''' سطر في استلام أوميت.
''' </summary>
Public Class PlatformReceiptLine
    Public Property ProductId As Integer
    ''' <summary>
    ''' Text properties default to "" and numeric ones to 0, so a line built without some values
    ''' still has no Nothing strings.
    ''' </summary>
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property Barcode As String = ""
    Public Property PlatformItemName As String = ""
    Public Property OrderedQty As Decimal
    Public Property ReceivedQty As Decimal
    Public Property BonusQty As Decimal
    Public Property UnitPrice As Decimal
    Public Property Expiry As String = ""
    Public Property BatchNo As String = ""
    Public Property Reason As String = ""
End Class

''' <summary>
''' ملخص استلام على أوميت.
''' </summary>
Public Class PlatformReceiptInfo
    Public Property ReceiptId As Integer
    Public Property CreatedAt As Date
    ''' <summary>
    ''' Status starts as "", while CreatedAt and the ids keep their type defaults until they are
    ''' assigned.
    ''' </summary>
    Public Property Status As String = ""
    Public Property SupplierId As Integer
End Class
