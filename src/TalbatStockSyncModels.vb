' Plain data classes for a stock sync: one settings object for connection, file names, filtering,
' pricing and schedule, one item per product, a result per run, info on each generated file, and a
' log entry for each change in quantity or price. They hold no behaviour except the computed
' Enabled flag on the settings.
Imports System.Collections.Generic

Public Class TalbatStockSyncSettings
    Public Property CompanyId As Integer
    Public Property FtpUrl As String = ""
    Public Property FtpUsername As String = ""
    Public Property FtpPassword As String = ""
    Public Property Port As Integer = 22
    Public Property ActiveFileName As String = "active"
    Public Property DeactiveFileName As String = "deactive"
    Public Property UploadDelaySeconds As Integer = 40
    Public Property MinQty As Decimal = 0.5D
    Public Property IntervalMinutes As Integer = 60
    Public Property PriceMarkup As Decimal = 0D
    Public Property ProductCategory As String = "الكل"
    ''' <summary>
    ''' The list starts empty, not Nothing, so callers can add to it without a null check.
    ''' </summary>
    Public Property ExcludedProductCategories As List(Of String) = New List(Of String)()
    Public Property ExclusionMode As TalbatExclusionMode = TalbatExclusionMode.Category
    Public Property IncludeBarcode As Boolean
    Public Property AutoSyncEnabled As Boolean = True
    Public Property DeactiveFileSourceMode As Integer
    Public Property OldDeactiveFileName As String = "olddactive"
    Public Property WarehouseId As Integer?
    Public Property LastStatus As String = ""
    Public Property LastSentAt As DateTime?

    'Markup settings
    Public Property MarkupMode As Integer = 0
    Public Property MarkupIsPercent As Boolean
    Public Property MarkupValue As Decimal
    Public Property MarkupMinPrice As Decimal
    Public Property MarkupAllCategories As Boolean = True
    Public Property MarkupCategories As List(Of String) = New List(Of String)()

    ''' <summary>
    ''' Enabled is true only when FtpUrl and FtpUsername hold non-blank text after trimming and both
    ''' Port and IntervalMinutes are above zero. The password and AutoSyncEnabled are not checked.
    ''' For example, with Port 22, IntervalMinutes 60 and FtpUrl set to a single space, the result
    ''' is false.
    ''' </summary>
    Public ReadOnly Property Enabled As Boolean
        Get
            ' Trim is called on FtpUrl and FtpUsername directly, so neither may be Nothing when
            ' this is read.
            Return (Me.FtpUrl.Trim() <> "" AndAlso Me.FtpUsername.Trim() <> "" AndAlso Me.Port > 0 AndAlso Me.IntervalMinutes > 0)
        End Get
    End Property
End Class

Public Class TalbatStockSyncItem
    Public Property ProductId As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property ProductCategory As String = ""
    Public Property Barcode As String = ""
    Public Property Qty As Decimal
    Public Property SellingPrice As Decimal
    Public Property HideFromOnlineCompanies As Boolean
End Class

Public Class TalbatStockSyncRunResult
    Public Property Success As Boolean
    Public Property Message As String = ""
    Public Property TotalCount As Integer
    Public Property ActiveCount As Integer
    Public Property DeactiveCount As Integer
    Public Property LocalFilePath As String = ""
    Public Property SentAt As DateTime?
End Class

Public Class TalbatGeneratedFileInfo
    Public Property LocalFilePath As String = ""
    Public Property RemoteFileName As String = ""
    Public Property ItemCount As Integer
End Class

Public Class TalbatChangeEntry
    Public Property SentAt As DateTime
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property ChangeText As String = ""
    ''' <summary>
    ''' The old values are nullable while the new ones are not, so an entry can record a new
    ''' quantity or price that has no earlier value.
    ''' </summary>
    Public Property OldQty As Integer?
    Public Property NewQty As Integer
    Public Property OldPrice As Decimal?
    Public Property NewPrice As Decimal
End Class
