' Records what a source database was found to contain: Boolean flags for tables and columns,
' string properties that hold source column names, and a list for international code column names.
' The Boolean properties start as False, the language default, until code elsewhere in the form
' sets them. The constructor gives the column-name properties it assigns an empty string instead
' of Nothing and creates an empty list, so a fresh instance can be compared, concatenated and
' added to without first testing for Nothing.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports ClosedXML.Excel

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

#Region "Helpers"
    Private NotInheritable Partial Class SourceSchemaInfo
        ''' <summary>
        ''' Table-level flags, one per source table; they begin False, so any table not yet marked
        ''' as found reads as absent.
        ''' </summary>
        Public Property HasItemsTable As Boolean
        Public Property HasCatNamesTable As Boolean
        Public Property HasUnitsTable As Boolean
        Public Property HasCustomersTable As Boolean
        Public Property HasStoresTable As Boolean
        Public Property HasStockBalanceTable As Boolean
        Public Property HasVendorsTable As Boolean
        Public Property HasPharmacyInfoTable As Boolean
        Public Property HasProducerCompaniesTable As Boolean
        Public Property HasScientificGroupsTable As Boolean
        Public Property HasItemFormatsTable As Boolean
        Public Property HasUsageCausesTable As Boolean
        Public Property HasItemOriginsTable As Boolean
        Public Property HasItemObjectsTable As Boolean
        ''' <summary>
        ''' From here the flags describe single columns rather than whole tables, grouped by the
        ''' table whose columns they cover.
        ''' </summary>
        Public Property HasItemId As Boolean
        Public Property HasItemCode As Boolean
        Public Property HasCatCode As Boolean
        Public Property HasCatNameAr As Boolean
        Public Property HasCatNameEn As Boolean
        Public Property HasItemNotes As Boolean
        Public Property HasItemExpire As Boolean
        Public Property HasItemMedicine As Boolean
        Public Property HasItemRequestLimit As Boolean
        Public Property HasItemSellPrice As Boolean
        Public Property HasItemPharmPrice As Boolean
        Public Property HasItemTax As Boolean
        Public Property HasItemSellTax As Boolean
        Public Property HasItemActive As Boolean
        Public Property HasItemService As Boolean
        Public Property HasItemOrigin As Boolean
        Public Property HasItemEffective As Boolean
        Public Property HasItemCode2 As Boolean
        Public Property HasItemIntCode As Boolean
        Public Property HasItemUserCode As Boolean
        Public Property HasItemScientificGroupId As Boolean
        Public Property HasItemFormatId As Boolean
        Public Property HasItemUsageCauseId As Boolean
        Public Property HasItemProducerCompanyId As Boolean
        ''' <summary>
        ''' Flags for three unit columns and for the two factor columns named for unit pairs 1–2 and
        ''' 1–3.
        ''' </summary>
        Public Property HasUnit1 As Boolean
        Public Property HasUnit2 As Boolean
        Public Property HasUnit3 As Boolean
        Public Property HasUnit12Factor As Boolean
        Public Property HasUnit13Factor As Boolean
        ''' <summary>
        ''' Flags for columns of the units table itself, kept apart from the unit columns held on
        ''' items.
        ''' </summary>
        Public Property HasUnitsId As Boolean
        Public Property HasUnitsCode As Boolean
        Public Property HasUnitsNameAr As Boolean
        ''' <summary>
        ''' Flags for the columns of the item objects table, including the item id that links a row
        ''' back to an item.
        ''' </summary>
        Public Property HasItemObjectId As Boolean
        Public Property HasItemObjectItemId As Boolean
        Public Property HasItemObjectBarcode As Boolean
        Public Property HasItemObjectInsertDate As Boolean
        Public Property HasItemObjectUpdateDate As Boolean
        Public Property HasDirectProductNameAr As Boolean
        Public Property HasDirectProductNameEn As Boolean
        ''' <summary>
        ''' Unlike the flags, this holds a column name as text; after construction it is an empty
        ''' string rather than Nothing.
        ''' </summary>
        Public Property Program2ItemIdColumn As String

        Public Sub New()
            ' Each name assigned here starts as an empty string, so string comparisons and
            ' concatenation behave on a new instance before any column is detected.
            Program2ItemIdColumn = ""
            Program2ItemCodeColumn = ""
            Program2NameArColumn = ""
            Program2NameEnColumn = ""
            Program2NotesColumn = ""
            Program2ExpireColumn = ""
            Program2MedicineColumn = ""
            Program2SellPriceColumn = ""
            Program2BuyPriceColumn = ""
            Program2ActiveColumn = ""
            Program2Code2Column = ""
            Program2IntCodeColumn = ""
            Program2UserCodeColumn = ""
            Program2ScientificNameColumn = ""
            Program2ProductDescriptionIdColumn = ""
            Program2ProductDescriptionNameArColumn = ""
            Program2ProductDescriptionNameEnColumn = ""
            Program2ProducerCompanyIdColumn = ""
            Program2ProducerCompanyNameArColumn = ""
            Program2ProducerCompanyNameEnColumn = ""
            Program2Unit1Column = ""
            Program2Unit2Column = ""
            Program2Unit3Column = ""
            Program2Unit12FactorColumn = ""
            Program2Unit13FactorColumn = ""
            ' A new empty list rather than Nothing, so names can be added immediately; its count
            ' stays zero until something fills it.
            Program2InternationalCodeColumns = New List(Of String)
        End Sub
    End Class
#End Region

End Class
