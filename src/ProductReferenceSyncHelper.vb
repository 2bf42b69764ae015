' Copies category, subcategory and unit-of-measure rows from one database to others. On the master
' node, a row is read, serialized to JSON and queued as one outbox entry per external branch
' target. On a receiving database, that JSON is deserialized and applied as an upsert or a delete.
' The three payload classes are the JSON shapes both sides share. Queue*ForAllBranches builds
' payloads through Create* and Load*, then hands them to QueueProductReferenceSync. Apply* finds
' the local row through Resolve*, first by ID and then by name; when nothing matches it inserts
' with the sender's ID through Insert*WithIdentity.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' JSON shape for one category row. CategoryName defaults to "" so the Trim calls in the apply path
''' do not meet Nothing when the JSON omits the name.
''' </summary>
Public Class CategorySyncPayload
    Public Property CategoryID As Integer
    Public Property CategoryName As String = ""
End Class

''' <summary>
''' JSON shape for one subcategory. It carries its parent's ID and name so the receiver can find or
''' create the parent before writing the subcategory.
''' </summary>
Public Class SubCategorySyncPayload
    Public Property ID As Integer
    Public Property SubCategoryName As String = ""
    Public Property CategoryID As Integer
    Public Property CategoryName As String = ""
End Class

''' <summary>
''' JSON shape for one unit row. Both names default to "" for the same reason as the other payloads.
''' </summary>
Public Class UnitMasterSyncPayload
    Public Property UnitID As Integer
    Public Property ArabicName As String = ""
    Public Property EnglishName As String = ""
End Class

Public Module ProductReferenceSyncHelper
    ''' <summary>
    ''' Entity-type tags written to the outbox and the change log. The UnitMaster value also serves
    ''' as the table name in InsertUnitWithIdentity.
    ''' </summary>
    Public Const CategorySyncEntityType As String = "CategoryMaster"
    Public Const SubCategorySyncEntityType As String = "SubCategoryMaster"
    Public Const UnitMasterSyncEntityType As String = "UnitMaster"
    ''' <summary>
    ''' Operation names. Callers' operation strings are trimmed and upper-cased before they are
    ''' compared with these, so "upsert " counts as UPSERT.
    ''' </summary>
    Public Const ProductReferenceOperationUpsert As String = "UPSERT"
    Public Const ProductReferenceOperationDelete As String = "DELETE"

    ''' <summary>
    ''' Returns "" when the row is missing or the ID is not positive. QueueProductReferenceSync
    ''' treats an empty payload on an UPSERT as nothing to send.
    ''' </summary>
    Public Function CreateCategorySyncPayload(connectionString As String, categoryId As Integer) As String
        Dim payload = LoadCategorySyncPayload(connectionString, categoryId)
        If payload Is Nothing OrElse payload.CategoryID <= 0 Then
            Return ""
        End If

        Return JsonConvert.SerializeObject(payload)
    End Function

    Public Function CreateSubCategorySyncPayload(connectionString As String, subCategoryId As Integer) As String
        Dim payload = LoadSubCategorySyncPayload(connectionString, subCategoryId)
        If payload Is Nothing OrElse payload.ID <= 0 Then
            Return ""
        End If

        Return JsonConvert.SerializeObject(payload)
    End Function

    Public Function CreateUnitMasterSyncPayload(connectionString As String, unitId As Integer) As String
        Dim payload = LoadUnitMasterSyncPayload(connectionString, unitId)
        If payload Is Nothing OrElse payload.UnitID <= 0 Then
            Return ""
        End If

        Return JsonConvert.SerializeObject(payload)
    End Function

    ''' <summary>
    ''' Builds the payload from the current row only for an UPSERT whose caller supplied none. A
    ''' DELETE passes through whatever payload was given, even "". Returns the number of branches
    ''' queued.
    ''' </summary>
    Public Function QueueCategorySyncForAllBranches(connectionString As String, categoryId As Integer,
                                                    operationType As String, Optional changedBy As String = "",
                                                    Optional notes As String = "", Optional payloadJson As String = "") As Integer
        ' If the category no longer exists, CreateCategorySyncPayload returns "", and the UPSERT
        ' is then refused downstream with a result of 0.
        If payloadJson = "" AndAlso operationType.Trim().ToUpperInvariant() = ProductReferenceOperationUpsert Then
            payloadJson = CreateCategorySyncPayload(connectionString, categoryId)
        End If

        Return QueueProductReferenceSync(connectionString, CategorySyncEntityType, categoryId.ToString(),
                                         operationType, payloadJson, changedBy, notes)
    End Function

    ''' <summary>
    ''' Same flow as the category version, using the subcategory payload, which embeds the parent
    ''' category.
    ''' </summary>
    Public Function QueueSubCategorySyncForAllBranches(connectionString As String, subCategoryId As Integer,
                                                       operationType As String, Optional changedBy As String = "",
                                                       Optional notes As String = "", Optional payloadJson As String = "") As Integer
        If payloadJson = "" AndAlso operationType.Trim().ToUpperInvariant() = ProductReferenceOperationUpsert Then
            payloadJson = CreateSubCategorySyncPayload(connectionString, subCategoryId)
        End If

        Return QueueProductReferenceSync(connectionString, SubCategorySyncEntityType, subCategoryId.ToString(),
                                         operationType, payloadJson, changedBy, notes)
    End Function

    ''' <summary>
    ''' Same flow as the category version, for units.
    ''' </summary>
    Public Function QueueUnitMasterSyncForAllBranches(connectionString As String, unitId As Integer,
                                                      operationType As String, Optional changedBy As String = "",
                                                      Optional notes As String = "", Optional payloadJson As String = "") As Integer
        If payloadJson = "" AndAlso operationType.Trim().ToUpperInvariant() = ProductReferenceOperationUpsert Then
            payloadJson = CreateUnitMasterSyncPayload(connectionString, unitId)
        End If

        Return QueueProductReferenceSync(connectionString, UnitMasterSyncEntityType, unitId.ToString(),
                                         operationType, payloadJson, changedBy, notes)
    End Function

    ''' <summary>
    ''' Shared queueing path. It returns 0 without queuing anything when the key or operation is
    ''' blank, the sync schema cannot be ensured, this database is not the master node, or an UPSERT
    ''' has no payload. Otherwise it writes one outbox entry per usable target and returns how many
    ''' entries were accepted.
    ''' </summary>
    Private Function QueueProductReferenceSync(connectionString As String, entityType As String, entityKey As String,
                                               operationType As String, payloadJson As String,
                                               changedBy As String, notes As String) As Integer
        If entityKey.Trim() = "" OrElse String.IsNullOrWhiteSpace(operationType) Then
            Return 0
        End If

        ' The schema check runs before the master-node check, so the sync tables exist before they
        ' are queried.
        If Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then
            Return 0
        End If

        If Not BranchSyncHelper.IsCurrentDatabaseMasterNode(connectionString) Then
            Return 0
        End If

        Dim normalizedOperation As String = operationType.Trim().ToUpperInvariant()
        ' A DELETE may go out with an empty payload, but an UPSERT needs the row data for the
        ' receiver to write.
        If normalizedOperation = ProductReferenceOperationUpsert AndAlso payloadJson = "" Then
            Return 0
        End If

        Dim queuedCount As Integer = 0
        ' Targets with no warehouse ID or a blank server address are skipped. Example: with three
        ' targets, one of them with WarehouseID 0, and both others accepted by QueueSyncOutbox,
        ' the result is 2.
        For Each target In BranchSyncHelper.GetExternalReplicationTargets(connectionString)
            If target Is Nothing OrElse target.WarehouseID <= 0 OrElse target.ServerAddress.Trim() = "" Then
                Continue For
            End If
            ' Every entry is queued with the source marked "MASTER", together with the target's
            ' warehouse details so the outbox row records where it is headed.
            Dim queued = BranchSyncHelper.QueueSyncOutbox(connectionString, entityType, entityKey, normalizedOperation,
                                                          payloadJson, 0, "MASTER", target.WarehouseID,
                                                          target.WarehouseName, target.ServerAddress)
            If queued > 0 Then
                queuedCount += 1
            End If
        Next

        ' One change-log entry covers the whole fan-out. It is written only when at least one
        ' branch was queued, so a broadcast that reached no branch leaves no log entry.
        If queuedCount > 0 Then
            BranchSyncHelper.AddMasterChangeLog(connectionString, entityType, entityKey, normalizedOperation,
                                                payloadJson, entityType, changedBy, notes)
        End If

        Return queuedCount
    End Function

    ''' <summary>
    ''' Applies a received category change on this database. It returns False when the schema cannot
    ''' be ensured or the JSON does not yield a payload, and True once a delete or upsert has run.
    ''' </summary>
    Public Function ApplyCategorySyncPayload(connectionString As String, payloadJson As String, operationType As String) As Boolean
        If Not DatabaseUpgradeHelper.EnsureCategoryRelationshipSchema(connectionString, True) Then
            Return False
        End If

        Dim payload As CategorySyncPayload = Nothing
        ' Malformed JSON is turned into Nothing, so a bad message returns False instead of
        ' throwing.
        Try
            payload = JsonConvert.DeserializeObject(Of CategorySyncPayload)(payloadJson)
        Catch
            payload = Nothing
        End Try

        If payload Is Nothing Then
            Return False
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The local row is matched by the sender's ID first and then by name. A category
            ' created separately on both sides is therefore updated rather than duplicated.
            Dim localId As Integer = ResolveCategoryId(cn, payload.CategoryID, payload.CategoryName)
            ' A delete with no local match still returns True, so applying the same delete twice
            ' is harmless.
            If operationType.Trim().ToUpperInvariant() = ProductReferenceOperationDelete Then
                If localId > 0 Then
                    Using delCmd As New SqlCommand("DELETE FROM dbo.Category WHERE CategoryID=@CategoryID", cn)
                        delCmd.Parameters.AddWithValue("@CategoryID", localId)
                        delCmd.ExecuteNonQuery()
                    End Using
                End If
                Return True
            End If

            ' When the match came from the name lookup, the local ID is kept; only the name is
            ' overwritten.
            If localId > 0 Then
                Using updateCmd As New SqlCommand("UPDATE dbo.Category SET CategoryName=@CategoryName WHERE CategoryID=@CategoryID", cn)
                    updateCmd.Parameters.AddWithValue("@CategoryID", localId)
                    updateCmd.Parameters.AddWithValue("@CategoryName", payload.CategoryName.Trim())
                    updateCmd.ExecuteNonQuery()
                End Using
            Else
                ' With no local match, the row is inserted under the master's ID so later messages
                ' for the same ID find it directly.
                InsertCategoryWithIdentity(cn, payload.CategoryID, payload.CategoryName)
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Applies a received subcategory change. The parent category is reconciled first, so the
    ''' subcategory row points at a category that exists locally.
    ''' </summary>
    Public Function ApplySubCategorySyncPayload(connectionString As String, payloadJson As String, operationType As String) As Boolean
        If Not DatabaseUpgradeHelper.EnsureCategoryRelationshipSchema(connectionString, True) Then
            Return False
        End If

        Dim payload As SubCategorySyncPayload = Nothing
        Try
            payload = JsonConvert.DeserializeObject(Of SubCategorySyncPayload)(payloadJson)
        Catch
            payload = Nothing
        End Try

        If payload Is Nothing Then
            Return False
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' The parent step runs only when the payload names a real parent. Otherwise the
            ' payload's CategoryID, which may be 0, is used as it is.
            If payload.CategoryID > 0 AndAlso payload.CategoryName.Trim() <> "" Then
                Dim localCategoryId As Integer = ResolveCategoryId(cn, payload.CategoryID, payload.CategoryName)
                If localCategoryId <= 0 Then
                    InsertCategoryWithIdentity(cn, payload.CategoryID, payload.CategoryName)
                ElseIf localCategoryId <> payload.CategoryID Then
                    payload.CategoryID = localCategoryId
                End If
            End If

            ' This lookup runs after the parent remap because the name fallback is scoped to the
            ' category ID.
            Dim localSubCategoryId As Integer = ResolveSubCategoryId(cn, payload.ID, payload.SubCategoryName, payload.CategoryID)
            If operationType.Trim().ToUpperInvariant() = ProductReferenceOperationDelete Then
                If localSubCategoryId > 0 Then
                    Using delCmd As New SqlCommand("DELETE FROM dbo.SubCategory WHERE ID=@ID", cn)
                        delCmd.Parameters.AddWithValue("@ID", localSubCategoryId)
                        delCmd.ExecuteNonQuery()
                    End Using
                End If
                Return True
            End If

            If localSubCategoryId > 0 Then
                ' The denormalized Category text column is rewritten together with CategoryID so
                ' both stay in agreement with the payload.
                Using updateCmd As New SqlCommand("UPDATE dbo.SubCategory SET SubCategoryName=@Name, Category=@CategoryName, CategoryID=@CategoryID WHERE ID=@ID", cn)
                    updateCmd.Parameters.AddWithValue("@ID", localSubCategoryId)
                    updateCmd.Parameters.AddWithValue("@Name", payload.SubCategoryName.Trim())
                    updateCmd.Parameters.AddWithValue("@CategoryName", payload.CategoryName.Trim())
                    updateCmd.Parameters.AddWithValue("@CategoryID", payload.CategoryID)
                    updateCmd.ExecuteNonQuery()
                End Using
            Else
                ' Inserts with the sender's ID given explicitly, with no identity-insert toggle,
                ' unlike the category and unit inserts.
                Using insertCmd As New SqlCommand("INSERT INTO dbo.SubCategory(ID, SubCategoryName, Category, CategoryID) VALUES(@ID,@Name,@CategoryName,@CategoryID)", cn)
                    insertCmd.Parameters.AddWithValue("@ID", payload.ID)
                    insertCmd.Parameters.AddWithValue("@Name", payload.SubCategoryName.Trim())
                    insertCmd.Parameters.AddWithValue("@CategoryName", payload.CategoryName.Trim())
                    insertCmd.Parameters.AddWithValue("@CategoryID", payload.CategoryID)
                    insertCmd.ExecuteNonQuery()
                End Using
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Applies a received unit change. After both the delete path and the upsert path, the
    ''' product-unit caches are invalidated so later reads see the change.
    ''' </summary>
    Public Function ApplyUnitMasterSyncPayload(connectionString As String, payloadJson As String, operationType As String) As Boolean
        ProductUnitHelper.EnsureUnitMasterSchema()

        Dim payload As UnitMasterSyncPayload = Nothing
        Try
            payload = JsonConvert.DeserializeObject(Of UnitMasterSyncPayload)(payloadJson)
        Catch
            payload = Nothing
        End Try

        If payload Is Nothing Then
            Return False
        End If

        Using cn As New SqlConnection(ModCS.cs)
            cn.Open()
            ' Matches by sender ID, then by either name; see ResolveUnitId.
            Dim localId As Integer = ResolveUnitId(cn, payload.UnitID, payload.ArabicName, payload.EnglishName)
            If operationType.Trim().ToUpperInvariant() = ProductReferenceOperationDelete Then
                If localId > 0 Then
                    Using delCmd As New SqlCommand("DELETE FROM dbo.UnitMaster WHERE UnitID=@UnitID", cn)
                        delCmd.Parameters.AddWithValue("@UnitID", localId)
                        delCmd.ExecuteNonQuery()
                    End Using
                End If
                ProductUnitHelper.InvalidateProductUnitCaches(0)
                Return True
            End If

            If localId > 0 Then
                Using updateCmd As New SqlCommand("UPDATE dbo.UnitMaster SET ArabicName=@ArabicName, EnglishName=@EnglishName WHERE UnitID=@UnitID", cn)
                    updateCmd.Parameters.AddWithValue("@UnitID", localId)
                    updateCmd.Parameters.AddWithValue("@ArabicName", payload.ArabicName.Trim())
                    updateCmd.Parameters.AddWithValue("@EnglishName", payload.EnglishName.Trim())
                    updateCmd.ExecuteNonQuery()
                End Using
            Else
                InsertUnitWithIdentity(cn, payload.UnitID, payload.ArabicName, payload.EnglishName)
            End If
            ' Runs after the update or insert, inside the connection scope, so the cache is
            ' cleared only once the write has completed without throwing.
            ProductUnitHelper.InvalidateProductUnitCaches(0)
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Reads one category row as a payload, or Nothing when the ID is not positive or no row
    ''' exists. Names are null-coalesced in SQL and trimmed again in code, so the payload never
    ''' carries Nothing.
    ''' </summary>
    Private Function LoadCategorySyncPayload(connectionString As String, categoryId As Integer) As CategorySyncPayload
        If categoryId <= 0 Then
            Return Nothing
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT TOP 1 CategoryID, RTRIM(ISNULL(CategoryName,N'')) AS CategoryName FROM dbo.Category WHERE CategoryID=@CategoryID", cn)
                cmd.Parameters.AddWithValue("@CategoryID", categoryId)
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Return New CategorySyncPayload With {
                            .CategoryID = Convert.ToInt32(reader("CategoryID")),
                            .CategoryName = reader("CategoryName").ToString().Trim()
                        }
                    End If
                End Using
            End Using
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a subcategory along with its parent's ID and name. A missing parent ID becomes 0.
    ''' </summary>
    Private Function LoadSubCategorySyncPayload(connectionString As String, subCategoryId As Integer) As SubCategorySyncPayload
        If subCategoryId <= 0 Then
            Return Nothing
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT TOP 1 sc.ID, RTRIM(ISNULL(sc.SubCategoryName,N'')) AS SubCategoryName,
       ISNULL(sc.CategoryID,0) AS CategoryID,
       RTRIM(ISNULL(c.CategoryName, sc.Category)) AS CategoryName
FROM dbo.SubCategory sc
LEFT JOIN dbo.Category c ON sc.CategoryID = c.CategoryID
WHERE sc.ID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", subCategoryId)
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Return New SubCategorySyncPayload With {
                            .ID = Convert.ToInt32(reader("ID")),
                            .SubCategoryName = reader("SubCategoryName").ToString().Trim(),
                            .CategoryID = Convert.ToInt32(reader("CategoryID")),
                            .CategoryName = reader("CategoryName").ToString().Trim()
                        }
                    End If
                End Using
            End Using
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads one unit row as a payload, with both names null-coalesced and trimmed, or returns
    ''' Nothing.
    ''' </summary>
    Private Function LoadUnitMasterSyncPayload(connectionString As String, unitId As Integer) As UnitMasterSyncPayload
        If unitId <= 0 Then
            Return Nothing
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT TOP 1 UnitID, RTRIM(ISNULL(ArabicName,N'')) AS ArabicName, RTRIM(ISNULL(EnglishName,N'')) AS EnglishName FROM dbo.UnitMaster WHERE UnitID=@UnitID", cn)
                cmd.Parameters.AddWithValue("@UnitID", unitId)
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Return New UnitMasterSyncPayload With {
                            .UnitID = Convert.ToInt32(reader("UnitID")),
                            .ArabicName = reader("ArabicName").ToString().Trim(),
                            .EnglishName = reader("EnglishName").ToString().Trim()
                        }
                    End If
                End Using
            End Using
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the local CategoryID matching the given ID, or else the first row whose trimmed name
    ''' equals the given name, or 0 when neither matches. The ID check is skipped for non-positive
    ''' IDs, and the name check is skipped for blank names.
    ''' </summary>
    Private Function ResolveCategoryId(cn As SqlConnection, categoryId As Integer, categoryName As String) As Integer
        If categoryId > 0 Then
            Using idCmd As New SqlCommand("SELECT TOP 1 CategoryID FROM dbo.Category WHERE CategoryID=@CategoryID", cn)
                idCmd.Parameters.AddWithValue("@CategoryID", categoryId)
                Dim existingId = idCmd.ExecuteScalar()
                If existingId IsNot Nothing AndAlso existingId IsNot DBNull.Value Then
                    ' ExecuteScalar returns Nothing when there is no row and DBNull for a NULL
                    ' value. Both cases fall through to the next lookup.
                    Return CInt(Val(existingId.ToString()))
                End If
            End Using
        End If

        If categoryName.Trim() <> "" Then
            Using byNameCmd As New SqlCommand("SELECT TOP 1 CategoryID FROM dbo.Category WHERE LTRIM(RTRIM(ISNULL(CategoryName,N'')))=@CategoryName", cn)
                byNameCmd.Parameters.AddWithValue("@CategoryName", categoryName.Trim())
                Dim existingId = byNameCmd.ExecuteScalar()
                If existingId IsNot Nothing AndAlso existingId IsNot DBNull.Value Then
                    Return CInt(Val(existingId.ToString()))
                End If
            End Using
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns the local subcategory matching by ID, or else by trimmed name within the given
    ''' category, or 0 otherwise. The name lookup runs even when the name is blank; it then matches
    ''' a row whose trimmed name is also blank in that category.
    ''' </summary>
    Private Function ResolveSubCategoryId(cn As SqlConnection, subCategoryId As Integer, subCategoryName As String, categoryId As Integer) As Integer
        If subCategoryId > 0 Then
            Using idCmd As New SqlCommand("SELECT TOP 1 ID FROM dbo.SubCategory WHERE ID=@ID", cn)
                idCmd.Parameters.AddWithValue("@ID", subCategoryId)
                Dim existingId = idCmd.ExecuteScalar()
                If existingId IsNot Nothing AndAlso existingId IsNot DBNull.Value Then
                    Return CInt(Val(existingId.ToString()))
                End If
            End Using
        End If

        Using byNameCmd As New SqlCommand("SELECT TOP 1 ID FROM dbo.SubCategory WHERE LTRIM(RTRIM(ISNULL(SubCategoryName,N'')))=@Name AND CategoryID=@CategoryID", cn)
            byNameCmd.Parameters.AddWithValue("@Name", subCategoryName.Trim())
            byNameCmd.Parameters.AddWithValue("@CategoryID", categoryId)
            Dim existingId = byNameCmd.ExecuteScalar()
            If existingId IsNot Nothing AndAlso existingId IsNot DBNull.Value Then
                Return CInt(Val(existingId.ToString()))
            End If
        End Using

        Return 0
    End Function

    ''' <summary>
    ''' Returns the local unit matching by ID, or else the first row matching either trimmed name,
    ''' or 0 otherwise.
    ''' </summary>
    Private Function ResolveUnitId(cn As SqlConnection, unitId As Integer, arabicName As String, englishName As String) As Integer
        If unitId > 0 Then
            Using idCmd As New SqlCommand("SELECT TOP 1 UnitID FROM dbo.UnitMaster WHERE UnitID=@UnitID", cn)
                idCmd.Parameters.AddWithValue("@UnitID", unitId)
                Dim existingId = idCmd.ExecuteScalar()
                If existingId IsNot Nothing AndAlso existingId IsNot DBNull.Value Then
                    Return CInt(Val(existingId.ToString()))
                End If
            End Using
        End If

        ' Each name takes part only when it is non-empty. Example: ArabicName "" and EnglishName
        ' "Box" match any row whose trimmed English name is "Box". Two blank names match nothing.
        Using byNameCmd As New SqlCommand("SELECT TOP 1 UnitID FROM dbo.UnitMaster WHERE (@ArabicName<>N'' AND LTRIM(RTRIM(ISNULL(ArabicName,N'')))=@ArabicName) OR (@EnglishName<>N'' AND LTRIM(RTRIM(ISNULL(EnglishName,N'')))=@EnglishName)", cn)
            byNameCmd.Parameters.AddWithValue("@ArabicName", arabicName.Trim())
            byNameCmd.Parameters.AddWithValue("@EnglishName", englishName.Trim())
            Dim existingId = byNameCmd.ExecuteScalar()
            If existingId IsNot Nothing AndAlso existingId IsNot DBNull.Value Then
                Return CInt(Val(existingId.ToString()))
            End If
        End Using

        Return 0
    End Function

    ''' <summary>
    ''' Inserts a category under a caller-chosen ID. When the column is an identity column,
    ''' IDENTITY_INSERT is switched on and off inside the same batch, because the setting is per
    ''' session and a plain insert would be refused.
    ''' </summary>
    Private Sub InsertCategoryWithIdentity(cn As SqlConnection, categoryId As Integer, categoryName As String)
        If IsIdentityColumn(cn, "Category", "CategoryID") Then
            Using cmd As New SqlCommand("SET IDENTITY_INSERT dbo.Category ON; INSERT INTO dbo.Category(CategoryID, CategoryName) VALUES(@CategoryID,@CategoryName); SET IDENTITY_INSERT dbo.Category OFF;", cn)
                cmd.Parameters.AddWithValue("@CategoryID", categoryId)
                cmd.Parameters.AddWithValue("@CategoryName", categoryName.Trim())
                cmd.ExecuteNonQuery()
            End Using
        Else
            Using cmd As New SqlCommand("INSERT INTO dbo.Category(CategoryID, CategoryName) VALUES(@CategoryID,@CategoryName)", cn)
                cmd.Parameters.AddWithValue("@CategoryID", categoryId)
                cmd.Parameters.AddWithValue("@CategoryName", categoryName.Trim())
                cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Same technique as InsertCategoryWithIdentity, for UnitMaster. The entity-type constant is
    ''' used as the table name because its value is the table name.
    ''' </summary>
    Private Sub InsertUnitWithIdentity(cn As SqlConnection, unitId As Integer, arabicName As String, englishName As String)
        If IsIdentityColumn(cn, UnitMasterSyncEntityType, "UnitID") Then
            Using cmd As New SqlCommand("SET IDENTITY_INSERT dbo.UnitMaster ON; INSERT INTO dbo.UnitMaster(UnitID, ArabicName, EnglishName) VALUES(@UnitID,@ArabicName,@EnglishName); SET IDENTITY_INSERT dbo.UnitMaster OFF;", cn)
                cmd.Parameters.AddWithValue("@UnitID", unitId)
                cmd.Parameters.AddWithValue("@ArabicName", arabicName.Trim())
                cmd.Parameters.AddWithValue("@EnglishName", englishName.Trim())
                cmd.ExecuteNonQuery()
            End Using
        Else
            Using cmd As New SqlCommand("INSERT INTO dbo.UnitMaster(UnitID, ArabicName, EnglishName) VALUES(@UnitID,@ArabicName,@EnglishName)", cn)
                cmd.Parameters.AddWithValue("@UnitID", unitId)
                cmd.Parameters.AddWithValue("@ArabicName", arabicName.Trim())
                cmd.Parameters.AddWithValue("@EnglishName", englishName.Trim())
                cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Looks up sys.columns for dbo.&lt;tableName&gt;. The table name goes into the OBJECT_ID
    ''' literal with single quotes doubled, while the column name is a parameter.
    ''' </summary>
    Private Function IsIdentityColumn(cn As SqlConnection, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlCommand("
SELECT TOP 1 ISNULL(c.is_identity,0)
FROM sys.columns c
WHERE c.object_id = OBJECT_ID(N'dbo." & tableName.Replace("'", "''") & "')
  AND c.name = @ColumnName", cn)
            cmd.Parameters.AddWithValue("@ColumnName", columnName)
            ' No matching column makes ExecuteScalar return Nothing, which is replaced with 0, so
            ' an unknown table or column reads as not an identity column. The bit value converts
            ' to 1 or 0.
            Return Convert.ToInt32(If(cmd.ExecuteScalar(), CObj(0))) > 0
        End Using
    End Function
End Module
