''' <summary>
''' Records one product's price move (names, barcode, observation time), with optional
''' pharmacy-channel prices and distributor, and derives the percent change from OldPrice and
''' NewPrice.
''' </summary>
Public Class AumetPriceChange
    Public Property ProductId As String = ""
    Public Property NameAr As String = ""
    Public Property NameEn As String = ""
    Public Property Barcode As String = ""
    Public Property OldPrice As Decimal
    Public Property NewPrice As Decimal
    Public Property ObservedAt As DateTime

    ' --- حقول خاصة بقناة اسمارت (AUMET Pharmacy) ---
    ' AumetPharmacy.Price القديم والجديد
    Public Property OldPharmacyPrice As Decimal?
    Public Property NewPharmacyPrice As Decimal?
    Public Property Distributor As String = ""

    ' --- حقول محسوبة ---
    Public ReadOnly Property ChangePercent As Decimal
        Get
            ' A zero or negative OldPrice gives 0, which also avoids dividing by zero.
            If OldPrice > 0 Then
                ' Example: 10 to 11.55 gives 15.5, and a price drop gives a negative percent.
                Return Math.Round(((NewPrice - OldPrice) * 100) / OldPrice, 1)
            Else
                Return 0
            End If
        End Get
    End Property

End Class
