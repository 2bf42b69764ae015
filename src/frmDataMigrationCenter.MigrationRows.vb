' Defines the nested data classes that the migration form uses to carry information read from a
' source database. SourceSchemaInfo records which source tables and columns were found, and its
' CanImportProducts property decides whether product import can proceed. The row classes hold one
' product, unit, customer or customer balance as read, mostly as text. SourceBarcodeEntry lists a
' product's barcodes, and ProductMigrationExecutionSummary counts the outcome of a product run.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports ClosedXML.Excel

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    Partial Private NotInheritable Class SourceSchemaInfo

        ''' <summary>
        ''' Flags recording which source tables and columns were found; CanImportProducts is derived
        ''' from them.
        ''' </summary>
        ''' <summary>
        ''' The column-name properties have no initializer, so each is Nothing until set.
        ''' </summary>
        Public Property Program2ItemCodeColumn As String
        Public Property Program2NameArColumn As String
        Public Property Program2NameEnColumn As String
        Public Property Program2NotesColumn As String
        Public Property Program2ExpireColumn As String
        Public Property Program2MedicineColumn As String
        Public Property Program2SellPriceColumn As String
        Public Property Program2BuyPriceColumn As String
        Public Property Program2ActiveColumn As String
        Public Property Program2Code2Column As String
        Public Property Program2IntCodeColumn As String
        Public Property Program2UserCodeColumn As String
        Public Property Program2ScientificNameColumn As String
        Public Property Program2ProductDescriptionIdColumn As String
        Public Property Program2ProductDescriptionNameArColumn As String
        Public Property Program2ProductDescriptionNameEnColumn As String
        Public Property Program2ProducerCompanyIdColumn As String
        Public Property Program2ProducerCompanyNameArColumn As String
        Public Property Program2ProducerCompanyNameEnColumn As String
        Public Property Program2Unit1Column As String
        Public Property Program2Unit2Column As String
        Public Property Program2Unit3Column As String
        Public Property Program2Unit12FactorColumn As String
        Public Property Program2Unit13FactorColumn As String
        ''' <summary>
        ''' Holds several column names at once, unlike the single-name properties above, so callers
        ''' must handle it being Nothing before they iterate it.
        ''' </summary>
        Public Property Program2InternationalCodeColumns As List(Of String)

        Public ReadOnly Property CanImportProducts As Boolean
            Get
                ' Item table and item code are always required, and a name source must also exist.
                ' For example, with the items table and code found, no category table and no
                ' Arabic name, but an English name column present, the result is True.
                Return HasItemsTable AndAlso
                       HasItemCode AndAlso
                       (((HasCatNamesTable AndAlso HasCatCode AndAlso HasCatNameAr) OrElse HasDirectProductNameAr) OrElse
                        HasDirectProductNameEn)
            End Get
        End Property

    End Class

    Private NotInheritable Class SourceProductMigrationRow

        ''' <summary>
        ''' Every text property starts as an empty string rather than Nothing, so a field the source
        ''' lacks reads as blank. Values such as prices and flags stay as raw text here, and no
        ''' conversion happens in this class.
        ''' </summary>
        Public Property ProductCode As String = ""
        Public Property NameAr As String = ""
        Public Property NameEn As String = ""
        Public Property NotesText As String = ""
        Public Property HasExpireText As String = ""
        Public Property IsMedicineText As String = ""
        Public Property ReorderPointText As String = ""
        Public Property SellPriceText As String = ""
        Public Property PharmPriceText As String = ""
        Public Property TaxText As String = ""
        Public Property SellTaxText As String = ""
        Public Property ActiveText As String = ""
        Public Property ServiceText As String = ""
        Public Property OriginText As String = ""
        Public Property Code2Text As String = ""
        Public Property IntCodeText As String = ""
        Public Property UserCodeText As String = ""
        Public Property BarcodeText As String = ""
        Public Property ScientificGroupName As String = ""
        Public Property ProductDescriptionName As String = ""
        Public Property UsageCauseName As String = ""
        Public Property ProducerCompanyName As String = ""
        Public Property ActiveIngredientName As String = ""
        Public Property Unit1Key As String = ""
        Public Property Unit2Key As String = ""
        Public Property Unit3Key As String = ""
        Public Property Unit12FactorText As String = ""
        Public Property Unit13FactorText As String = ""
        Public Property IsColdText As String = ""
        ''' <summary>
        ''' Created for each instance, so barcodes can be added without a Nothing check. It can hold
        ''' more entries than the single BarcodeText value.
        ''' </summary>
        Public Property AllBarcodes As New List(Of SourceBarcodeEntry)

    End Class

    Private NotInheritable Class SourceBarcodeEntry

        Public Property Barcode As String = ""
        ''' <summary>
        ''' Has no value when no insertion time is recorded. ObjectId defaults to 0.
        ''' </summary>
        Public Property InsertedAt As DateTime?
        Public Property ObjectId As Integer

    End Class

    Private NotInheritable Class ProductMigrationExecutionSummary

        ''' <summary>
        ''' All three counts start at 0, and only the code that runs the migration changes them.
        ''' </summary>
        Public Property InsertedCount As Integer
        Public Property UpdatedCount As Integer
        Public Property FailedCount As Integer

    End Class

    Private NotInheritable Class SourceUnitMigrationRow

        Public Property UnitName As String = ""

    End Class

    Private NotInheritable Class SourceCustomerMigrationRow

        Public Property CustomerCode As String = ""
        Public Property CustomerName As String = ""
        ''' <summary>
        ''' Unlike the other text fields, this one defaults to Nothing, so a missing second contact
        ''' can be told apart from an empty one.
        ''' </summary>
        Public Property ContactNo2 As String = Nothing
        ''' <summary>
        ''' Nullable, so a customer without a payment method code keeps no value instead of 0.
        ''' </summary>
        Public Property PaymentMethodCode As Integer?
        Public Property ContactNo As String = ""
        Public Property Address As String = ""
        Public Property Remarks As String = ""
        ''' <summary>
        ''' The balance and the three discount amounts default to 0 when the source gives no value.
        ''' </summary>
        Public Property OpeningBalance As Decimal
        Public Property OpeningBalanceType As String = ""
        Public Property LocalOriginDiscount As Decimal
        Public Property ImportedOriginDiscount As Decimal
        Public Property OtherOriginDiscount As Decimal

    End Class

    Partial Private NotInheritable Class SourceCustomerCurrentBalanceRow

        ''' <summary>
        ''' Carries only the code, the name and the balance, which is less than
        ''' SourceCustomerMigrationRow holds.
        ''' </summary>
        Public Property CustomerCode As String = ""
        Public Property CustomerName As String = ""
        Public Property OpeningBalance As Decimal

    End Class

End Class
