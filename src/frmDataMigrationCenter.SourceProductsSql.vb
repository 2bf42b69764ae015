' Builds the T-SQL that reads products from a legacy source database, and saves opening stock
' balances into the target database. BuildSourceProductsSql picks one of two source layouts
' through IsProgram2Selected. SourceSchemaInfo flags decide which columns are read, which become
' empty-string constants and which lookup tables are joined. Both branches return the same column
' names in the same order, so one reader can consume either result. Two small helpers build the
' text conversions and the newest-barcode subquery with its ordering. SaveOpeningStockRows stages,
' upserts, checks and posts stock on one connection inside one transaction, and any failure rolls
' all of it back.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the product SELECT as plain text for the caller to run. Every output column is text,
    ''' so prices, flags, unit factors and names all arrive as strings and are parsed later.
    ''' </summary>
    Private Function BuildSourceProductsSql(ByVal info As SourceSchemaInfo) As String
        If Me.IsProgram2Selected Then
            Dim sbProgram2 As New System.Text.StringBuilder()
            ' In this layout, column names come from info rather than fixed names. When info is
            ' Nothing, an empty column name is passed. The third argument sets a width for each
            ' column: 50 for the code, 100 for the barcode and int code, 200 for lookup names, and
            ' 255 elsewhere.
            Dim program2CodeExpression As String = Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2ItemCodeColumn), 50)
            Dim program2NameArExpression As String = Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2NameArColumn), 255)
            Dim program2NameEnExpression As String = Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2NameEnColumn), 255)
            Dim program2BarcodeExpression As String = Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2IntCodeColumn), 100)
            Dim program2IntCodeExpression As String = Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2IntCodeColumn), 100)
            ' The product description prefers the Arabic name and falls back to the English one.
            ' NULLIF turns an empty value into NULL so that COALESCE skips it. The final ISNULL
            ' and trim give N'' when both are empty. These conditions match the LEFT JOIN below,
            ' so the pd alias always exists whenever this expression uses it.
            Dim program2ProductDescriptionExpression As String = If(info IsNot Nothing AndAlso info.HasItemFormatsTable AndAlso info.HasItemFormatId AndAlso info.Program2ProductDescriptionIdColumn <> "", _
                                                                    "LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(200), COALESCE(NULLIF(" & Me.BuildSourceTextExpressionByColumn("pd", info.Program2ProductDescriptionNameArColumn, 200) & ", N''), NULLIF(" & Me.BuildSourceTextExpressionByColumn("pd", info.Program2ProductDescriptionNameEnColumn, 200) & ", N''))), N'')))", _
                                                                    "N''")
            ' The producer company follows the same Arabic-then-English fallback through the pc
            ' alias. Otherwise it becomes N''.
            Dim program2ProducerCompanyExpression As String = If(info IsNot Nothing AndAlso info.HasProducerCompaniesTable AndAlso info.HasItemProducerCompanyId, _
                                                                  "LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(200), COALESCE(NULLIF(" & Me.BuildSourceTextExpressionByColumn("pc", info.Program2ProducerCompanyNameArColumn, 200) & ", N''), NULLIF(" & Me.BuildSourceTextExpressionByColumn("pc", info.Program2ProducerCompanyNameEnColumn, 200) & ", N''))), N'')))", _
                                                                  "N''")
            ' DISTINCT removes duplicate rows that the LEFT JOINs can produce. ORDER BY
            ' ProductCode is still valid because that column is in the select list.
            sbProgram2.AppendLine("SELECT DISTINCT")
            sbProgram2.AppendLine("    " & program2CodeExpression & " AS ProductCode,")
            sbProgram2.AppendLine("    " & program2NameArExpression & " AS NameAr,")
            sbProgram2.AppendLine("    " & program2NameEnExpression & " AS NameEn,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2NotesColumn), 255) & " AS NotesText,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2ExpireColumn), 255) & " AS HasExpireText,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2MedicineColumn), 255) & " AS IsMedicineText,")
            ' This layout has no source for some fields, so they are emitted as literals to keep
            ' the column list aligned with the other branch. ServiceText is N'0', while the other
            ' literal columns are empty.
            sbProgram2.AppendLine("    N'' AS ReorderPointText,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2SellPriceColumn), 255) & " AS SellPriceText,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2BuyPriceColumn), 255) & " AS PharmPriceText,")
            sbProgram2.AppendLine("    N'' AS TaxText,")
            sbProgram2.AppendLine("    N'' AS SellTaxText,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2ActiveColumn), 255) & " AS ActiveText,")
            sbProgram2.AppendLine("    N'0' AS ServiceText,")
            sbProgram2.AppendLine("    N'' AS OriginText,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2Code2Column), 255) & " AS Code2Text,")
            sbProgram2.AppendLine("    " & program2BarcodeExpression & " AS IntCodeText,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2UserCodeColumn), 255) & " AS UserCodeText,")
            sbProgram2.AppendLine("    " & program2IntCodeExpression & " AS BarcodeText,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2ScientificNameColumn), 200) & " AS ScientificGroupName,")
            sbProgram2.AppendLine("    " & program2ProductDescriptionExpression & " AS ProductDescriptionName,")
            sbProgram2.AppendLine("    N'' AS UsageCauseName,")
            sbProgram2.AppendLine("    " & program2ProducerCompanyExpression & " AS ProducerCompanyName,")
            sbProgram2.AppendLine("    N'' AS ActiveIngredientName,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2Unit1Column), 255) & " AS Unit1Key,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2Unit2Column), 255) & " AS Unit2Key,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2Unit3Column), 255) & " AS Unit3Key,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2Unit12FactorColumn), 255) & " AS Unit12FactorText,")
            sbProgram2.AppendLine("    " & Me.BuildSourceTextExpressionByColumn("p", If(info Is Nothing, "", info.Program2Unit13FactorColumn), 255) & " AS Unit13FactorText")
            ' Every column expression above refers to the alias p, so the alias must stay p.
            sbProgram2.AppendLine("FROM " & GetActiveSourceItemsTableName() & " p")
            If info IsNot Nothing AndAlso info.HasItemFormatsTable AndAlso info.HasItemFormatId AndAlso info.Program2ProductDescriptionIdColumn <> "" Then
                ' The join uses a column with the same name on both sides, taken from info and
                ' escaped as an identifier.
                sbProgram2.AppendLine("LEFT JOIN " & Me.GetActiveSourceProductDescriptionTableName() & " pd ON pd." & Me.EscapeSqlIdentifier(info.Program2ProductDescriptionIdColumn) & " = p." & Me.EscapeSqlIdentifier(info.Program2ProductDescriptionIdColumn))
            End If
            If info IsNot Nothing AndAlso info.HasProducerCompaniesTable AndAlso info.HasItemProducerCompanyId AndAlso info.Program2ProducerCompanyIdColumn <> "" Then
                sbProgram2.AppendLine("LEFT JOIN " & Me.GetActiveSourceProducerCompaniesTableName() & " pc ON pc." & Me.EscapeSqlIdentifier(info.Program2ProducerCompanyIdColumn) & " = p." & Me.EscapeSqlIdentifier(info.Program2ProducerCompanyIdColumn))
            End If
            ' SQL Server cannot use SELECT aliases in WHERE, so the name expressions are repeated
            ' here. A product is kept when either its Arabic or its English name is non-empty.
            sbProgram2.AppendLine("WHERE (" & program2NameArExpression & " <> N''")
            sbProgram2.AppendLine("       OR " & program2NameEnExpression & " <> N'')")
            sbProgram2.AppendLine("ORDER BY ProductCode")
            Return sbProgram2.ToString()
        Else
            Dim sb As New System.Text.StringBuilder()
            ' Each flag requires both the lookup table and the linking column on Item_Catalog. The
            ' same flag guards the SELECT expression and its LEFT JOIN, so they appear together or
            ' not at all.
            Dim hasItemObjects As Boolean = info IsNot Nothing AndAlso info.HasItemObjectsTable AndAlso info.HasItemId AndAlso info.HasItemObjectItemId AndAlso info.HasItemObjectBarcode
            Dim hasScientificGroups As Boolean = info IsNot Nothing AndAlso info.HasScientificGroupsTable AndAlso info.HasItemScientificGroupId
            Dim hasItemFormats As Boolean = info IsNot Nothing AndAlso info.HasItemFormatsTable AndAlso info.HasItemFormatId
            Dim hasUsageCauses As Boolean = info IsNot Nothing AndAlso info.HasUsageCausesTable AndAlso info.HasItemUsageCauseId
            Dim hasItemOrigins As Boolean = info IsNot Nothing AndAlso info.HasItemOriginsTable AndAlso info.HasItemOrigin
            Dim hasProducerCompanies As Boolean = info IsNot Nothing AndAlso info.HasProducerCompaniesTable AndAlso info.HasItemProducerCompanyId

            sb.AppendLine("SELECT DISTINCT")
            ' This trimmed NVARCHAR(50) form of itm_code is repeated as the join key to cat_n. The
            ' two must stay identical, or codes such as ' 1001 ' and 1001 will stop matching.
            sb.AppendLine("    LTRIM(RTRIM(CONVERT(NVARCHAR(50), s.itm_code))) AS ProductCode,")
            ' When both names are empty, NameAr gets a fixed Arabic label followed by the code.
            ' Stocked items with no name, which the WHERE clause keeps, therefore still get a
            ' usable name.
            sb.AppendLine("    CASE WHEN ISNULL(n.name_ar, N'') = N'' AND ISNULL(n.name_en, N'') = N'' THEN N'صنف بدون اسم - ' + LTRIM(RTRIM(CONVERT(NVARCHAR(50), s.itm_code))) ELSE ISNULL(n.name_ar, N'') END AS NameAr,")
            sb.AppendLine("    ISNULL(n.name_en, N'') AS NameEn,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemNotes, "s.itm_notes") & " AS NotesText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemExpire, "s.itm_has_expire") & " AS HasExpireText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemMedicine, "s.itm_ismedicine") & " AS IsMedicineText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemRequestLimit, "s.itm_request_limit") & " AS ReorderPointText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemSellPrice, "s.itm_def_sell_price") & " AS SellPriceText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemPharmPrice, "s.itm_def_pharm_price") & " AS PharmPriceText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemTax, "s.itm_def_tax") & " AS TaxText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemSellTax, "s.itm_sell_tax") & " AS SellTaxText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemActive, "s.itm_active") & " AS ActiveText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemService, "s.itm_srvc") & " AS ServiceText,")
            ' When Item_Origins can be joined, the Arabic origin text replaces the raw itm_origin
            ' value. Otherwise the raw column is read as text, or N'' if it is absent.
            sb.AppendLine("    " & If(hasItemOrigins, "LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(255), ioo.io_text_ar), N'')))", BuildSourceTextExpression(info.HasItemOrigin, "s.itm_origin")) & " AS OriginText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemCode2, "s.itm_code2") & " AS Code2Text,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemIntCode, "s.itm_int_code") & " AS IntCodeText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemUserCode, "s.itm_usr_code") & " AS UserCodeText,")
            ' The barcode is a correlated subquery that picks one value for each item. It yields
            ' NULL rather than N'' when no object row qualifies.
            sb.AppendLine("    " & If(hasItemObjects, BuildSourceLatestBarcodeExpression(info, "s"), "N''") & " AS BarcodeText,")
            sb.AppendLine("    " & If(hasScientificGroups, "LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(200), sg.sg_name_ar), N'')))", "N''") & " AS ScientificGroupName,")
            sb.AppendLine("    " & If(hasItemFormats, "LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(200), itf.itf_name_ar), N'')))", "N''") & " AS ProductDescriptionName,")
            sb.AppendLine("    " & If(hasUsageCauses, "LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(200), uc.uc_name_ar), N'')))", "N''") & " AS UsageCauseName,")
            sb.AppendLine("    " & If(hasProducerCompanies, "LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(200), pc.com_name_ar), N'')))", "N''") & " AS ProducerCompanyName,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasItemEffective, "s.itm_effictive") & " AS ActiveIngredientName,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasUnit1, "s.itm_unit1") & " AS Unit1Key,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasUnit2, "s.itm_unit2") & " AS Unit2Key,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasUnit3, "s.itm_unit3") & " AS Unit3Key,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasUnit12Factor, "s.itm_unit1_unit2") & " AS Unit12FactorText,")
            sb.AppendLine("    " & BuildSourceTextExpression(info.HasUnit13Factor, "s.itm_unit1_unit3") & " AS Unit13FactorText")
            sb.AppendLine("FROM Item_Catalog s")
            ' cat_n is grouped by the trimmed code, so several name rows for one code collapse
            ' into one. This keeps the LEFT JOIN from multiplying catalog rows. MAX picks the
            ' greatest trimmed name, so a non-empty name wins over an empty one.
            sb.AppendLine("LEFT JOIN (")
            sb.AppendLine("    SELECT")
            sb.AppendLine("        LTRIM(RTRIM(CONVERT(NVARCHAR(50), code))) AS code_key,")
            sb.AppendLine("        MAX(LTRIM(RTRIM(ISNULL(name_ar, N'')))) AS name_ar,")
            ' Without an English name column, MAX(N'') keeps the n.name_en column present so that
            ' later references still resolve.
            sb.AppendLine("        " & If(info.HasCatNameEn, "MAX(LTRIM(RTRIM(ISNULL(name_en, N'')))) AS name_en", "MAX(N'') AS name_en"))
            sb.AppendLine("    FROM cat_n")
            sb.AppendLine("    GROUP BY LTRIM(RTRIM(CONVERT(NVARCHAR(50), code)))")
            sb.AppendLine(") n ON n.code_key = LTRIM(RTRIM(CONVERT(NVARCHAR(50), s.itm_code)))")

            If hasScientificGroups Then
                sb.AppendLine("LEFT JOIN Scientific_Groups sg ON sg.sg_id = s.itm_scientific_group_id")
            End If
            If hasItemFormats Then
                sb.AppendLine("LEFT JOIN Item_Formats itf ON itf.itf_id = s.itm_itf_id")
            End If
            If hasUsageCauses Then
                sb.AppendLine("LEFT JOIN Usage_Causes uc ON uc.uc_id = s.itm_usage_manner_id")
            End If
            If hasItemOrigins Then
                sb.AppendLine("LEFT JOIN Item_Origins ioo ON ioo.io_id = s.itm_origin")
            End If
            If hasProducerCompanies Then
                sb.AppendLine("LEFT JOIN Company pc ON pc.com_id = s.com_id")
            End If

            ' An item passes if it has any name, or if any Item_Class_Store row holds a quantity
            ' above zero for it. Unnamed items with stock are therefore still imported, which lets
            ' the opening-stock save find a product for their balances.
            sb.AppendLine("WHERE (ISNULL(n.name_ar, N'') <> N'' OR ISNULL(n.name_en, N'') <> N'')")
            sb.AppendLine("   OR EXISTS (SELECT 1 FROM Item_Class_Store st WHERE st.itm_id = s.itm_id AND ISNULL(st.itm_qty, 0) > 0)")
            sb.AppendLine("ORDER BY ProductCode")
            Return sb.ToString()
        End If
    End Function

    ''' <summary>
    ''' Builds a scalar subquery returning the newest usable barcode from the item objects table for
    ''' the row aliased sourceAlias. A blank or Nothing alias falls back to s.
    ''' </summary>
    Private Function BuildSourceLatestBarcodeExpression(ByVal info As SourceSchemaInfo, ByVal sourceAlias As String) As String
        Dim normalizedSourceAlias As String = (If(sourceAlias, "")).Trim()
        If normalizedSourceAlias = "" Then
            normalizedSourceAlias = "s"
        End If

        Dim sb As New System.Text.StringBuilder()
        ' The value is converted to NVARCHAR(100) and trimmed, and the same conversion is repeated
        ' in each filter so that the test and the result agree.
        sb.Append("(SELECT TOP 1 LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(100), io.io_itm_int), N'')))")
        sb.Append(" FROM ")
        sb.Append(SourceItemObjectsTableName)
        sb.Append(" io")
        sb.Append(" WHERE io.io_itm_id = ")
        sb.Append(normalizedSourceAlias)
        sb.Append(".itm_id")
        sb.Append(" AND LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(100), io.io_itm_int), N''))) <> N''")
        ' NOT LIKE '%[^0-9]%' rejects any value containing a non-digit. For example, '1234-5678'
        ' fails on the dash, while '12345678' passes.
        sb.Append(" AND LTRIM(RTRIM(CONVERT(NVARCHAR(100), io.io_itm_int))) NOT LIKE N'%[^0-9]%'")
        ' The minimum length is formatted with the invariant culture so the SQL always receives
        ' plain ASCII digits. With a minimum of 8, '1234567' is rejected and '12345678' is kept.
        sb.Append(" AND LEN(LTRIM(RTRIM(CONVERT(NVARCHAR(100), io.io_itm_int)))) >= " & MinImportedBarcodeLength.ToString(CultureInfo.InvariantCulture))
        sb.Append(" ORDER BY ")
        sb.Append(BuildSourceItemObjectsLatestOrderBy(info, "io"))
        sb.Append(")")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds the ORDER BY list that defines "latest". Insert date comes first, then update date,
    ''' then io_id, each descending and included only if the schema has the column. With insert date
    ''' and io_id present, the result is "io.sec_insert_date DESC, io.io_id DESC".
    ''' </summary>
    Private Function BuildSourceItemObjectsLatestOrderBy(ByVal info As SourceSchemaInfo, ByVal aliasName As String) As String
        Dim parts As New List(Of String)()
        Dim normalizedAlias As String = (If(aliasName, "")).Trim()
        If normalizedAlias = "" Then
            normalizedAlias = "io"
        End If

        If info IsNot Nothing AndAlso info.HasItemObjectInsertDate Then
            parts.Add(normalizedAlias & ".sec_insert_date DESC")
        End If

        If info IsNot Nothing AndAlso info.HasItemObjectUpdateDate Then
            parts.Add(normalizedAlias & ".sec_update_date DESC")
        End If

        If info IsNot Nothing AndAlso info.HasItemObjectId Then
            parts.Add(normalizedAlias & ".io_id DESC")
        End If

        ' With none of those columns, or with info Nothing, the fallback is the numerically
        ' greatest-looking barcode. Because the value is text, this is a text ordering: '9' sorts
        ' above '10'.
        If parts.Count = 0 Then
            Return normalizedAlias & ".io_itm_int DESC"
        End If

        Return String.Join(", ", parts)
    End Function

    ''' <summary>
    ''' Returns N'' when the column is missing, so the SELECT stays valid on older schemas.
    ''' Otherwise the value is converted to NVARCHAR(255), NULL becomes N'' and it is trimmed. For
    ''' example, NULL gives '' and '  12.5 ' gives '12.5'.
    ''' </summary>
    Private Function BuildSourceTextExpression(ByVal hasColumn As Boolean, ByVal columnReference As String) As String
        If Not hasColumn Then
            Return "N''"
        End If
        Return "LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(255), " & columnReference & "), N'')))"
    End Function

    ''' <summary>
    ''' Writes opening stock through a temporary stage table and returns the tuple from
    ''' ExecuteOpeningStockStageUpsert. Either all the work commits or it is rolled back.
    ''' </summary>
    Private Function SaveOpeningStockRows(ByVal rows As List(Of SourceOpeningStockMigrationRow), ByVal targetConnectionString As String) As ValueTuple(Of Integer, Integer)
        Using conn As New SqlConnection(targetConnectionString)
            conn.Open()
            ' Every step shares conn and tran. The #MigrationOpeningStockStage temp table exists
            ' only on this connection, so the calls cannot be split across connections.
            Using tran As SqlTransaction = conn.BeginTransaction()
                Try
                    ' The stage table must exist before the bulk copy fills it from rows.
                    CreateOpeningStockMigrationStageTable(conn, tran)
                    BulkCopyTable(conn, tran, "#MigrationOpeningStockStage", BuildOpeningStockMigrationStageTable(rows))
                    Dim result As ValueTuple(Of Integer, Integer) = ExecuteOpeningStockStageUpsert(conn, tran)

                    ' Lists up to 30 stage codes that have no ProductID and a positive quantity,
                    ' with each code's summed quantity. Every row also carries the full count of
                    ' such distinct codes.
                    Using cmdMissing As New SqlCommand("SELECT TOP (30) ProductCode,CAST(SUM(Qty) AS decimal(18,4)) AS Qty,(SELECT COUNT(DISTINCT ProductCode) FROM #MigrationOpeningStockStage WHERE ProductID IS NULL AND Qty>0) AS Total FROM #MigrationOpeningStockStage WHERE ProductID IS NULL AND Qty>0 GROUP BY ProductCode ORDER BY ProductCode", conn, tran)
                        Dim missingCodes As New List(Of String)()
                        Dim missingTotal As Integer = 0
                        Using reader As SqlDataReader = cmdMissing.ExecuteReader()
                            While reader.Read()
                                ' Total is the same on every row. It stays 0 only when no rows are
                                ' returned.
                                missingTotal = Convert.ToInt32(reader("Total"))
                                ' The quantity is shown with up to four decimals and no trailing
                                ' zeros. For example, 12.5000 becomes '12.5' and 3 becomes '3'.
                                missingCodes.Add(Convert.ToString(reader("ProductCode")) & "  (رصيد " & Convert.ToDecimal(reader("Qty")).ToString("0.####", CultureInfo.InvariantCulture) & ")")
                            End While
                        End Using
                        ' Any unmatched stocked code aborts the whole save. The message lists the
                        ' fetched codes. With 45 missing codes, 30 are listed and the message adds
                        ' that 15 more remain.
                        If missingTotal > 0 Then
                            Throw New InvalidOperationException("لم يتم نقل أرصدة الأصناف: " & missingTotal.ToString() & " صنف عليه رصيد في البرنامج القديم ومالوش صنف مقابل هنا، ولازم كل رصيد يتنقل." & vbCrLf & "راجع الأكواد دي (صنف من غير كود، أو صنف مانتقلش)، صححها في البرنامج القديم أو أضفها، وبعدين أعد تنفيذ التحويل:" & vbCrLf & String.Join(vbCrLf, missingCodes) & If(missingTotal > missingCodes.Count, vbCrLf & "… و" & (missingTotal - missingCodes.Count).ToString() & " صنف تاني.", ""))
                        End If
                    End Using

                    ' The ledger rebuild runs only after the missing-product check passes, and
                    ' inside the same transaction as the upsert.
                    RebuildOpeningStockLedgerEntries(conn, tran)
                    tran.Commit()
                    Return result
                Catch ex As Exception
                    ' A rollback failure is swallowed so that it cannot replace the original
                    ' exception. A bare Throw then rethrows that exception with its stack trace
                    ' intact.
                    Try
                        tran.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Function
End Class
