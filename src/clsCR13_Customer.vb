' Copies customer records between databases as JSON. On the master node, a customer row and its
' saved addresses are read, serialized, and queued in the sync outbox for each valid replication
' target. On the receiving side, the same JSON is deserialized and written as an insert, update or
' delete inside one transaction. CustomerMasterSyncPayload is the shape both directions share, and
' CustomerAddressItem carries the address list that travels with it. Text is trimmed and the
' classification is normalized when the row is loaded and again when it is applied, so both ends
' store the same values.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' Property defaults mean a JSON property that is absent deserializes to an empty string, "Regular"
''' or "D" rather than Nothing. Those defaults match the ISNULL fallbacks in the load query.
''' </summary>
Public Class CustomerMasterSyncPayload
    Public Property ID As Integer
    Public Property CustomerID As String = ""
    Public Property Name As String = ""
    Public Property Gender As String = ""
    Public Property Address As String = ""
    Public Property City As String = ""
    Public Property ContactNo As String = ""
    Public Property EmailID As String = ""
    Public Property Remarks As String = ""
    Public Property State As String = ""
    Public Property ZipCode As String = ""
    Public Property OpeningBalance As Decimal
    Public Property OpeningBalanceType As String = ""
    ''' <summary>
    ''' "Regular" is also the value the apply step writes when the incoming type is blank.
    ''' </summary>
    Public Property CustomerType As String = "Regular"
    Public Property CustomerSubType As String = ""
    ''' <summary>
    ''' "D" is the same fallback NormalizeCustomerClassification returns for any value outside A to
    ''' D.
    ''' </summary>
    Public Property CustomerClassification As String = "D"
    Public Property SellAtCost As Boolean
    Public Property AdditionalDiscountPercent As Decimal
    ''' <summary>
    ''' The photo bytes travel as base64 text so they survive JSON. An empty string means no photo,
    ''' and applying it writes NULL.
    ''' </summary>
    Public Property PhotoBase64 As String = ""
    ''' <summary>
    ''' This has no default, so it stays Nothing unless the loader fills it. On apply, a non-Nothing
    ''' list makes the address schema a requirement.
    ''' </summary>
    Public Property Addresses As List(Of CustomerAddressItem)
End Class

' One Label + one full address block + optional contact phone per record; several records per customer.
Public Class CustomerAddressItem
    Public Property Label As String = ""
    Public Property AddressText As String = ""
    Public Property Phone As String = ""
    Public Property IsDefault As Boolean
    ''' <summary>
    ''' Builds a one-line label for the address. For example, Label "Home", AddressText "12 Main St"
    ''' and Phone "555" give "Home: 12 Main St  (555)". A blank label or phone simply drops that
    ''' part.
    ''' </summary>
    Public Function DisplayText() As String
        Dim addr = If(AddressText, "").Trim()
        If (If(Label, "")).Trim() <> "" Then
            addr = Label.Trim() & ": " & addr
        End If
        If (If(Phone, "")).Trim() <> "" Then
            addr = addr & "  (" & Phone.Trim() & ")"
        End If
        Return addr
    End Function
    ''' <summary>
    ''' Anything that displays the item through ToString, such as a bound list, shows the same text
    ''' as DisplayText.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return DisplayText()
    End Function
End Class

Public Module CustomerMasterSyncHelper
    ''' <summary>
    ''' These strings are the entity type and operation names written to the outbox and change log.
    ''' Incoming operation names are trimmed and upper-cased before they are compared with these
    ''' values.
    ''' </summary>
    Public Const CustomerMasterEntityType As String = "CustomerMaster"
    Public Const CustomerMasterOperationUpsert As String = "UPSERT"
    Public Const CustomerMasterOperationDelete As String = "DELETE"

    ''' <summary>
    ''' Returns "" when the schema cannot be ensured or no row has this ID. The queueing code treats
    ''' "" as "nothing to send".
    ''' </summary>
    Public Function CreateCustomerMasterSyncPayload(connectionString As String, customerDbId As Integer) As String
        Dim payload = LoadCustomerMasterSyncPayload(connectionString, customerDbId)
        If payload Is Nothing Then Return ""
        Return JsonConvert.SerializeObject(payload)
    End Function

    ''' <summary>
    ''' Returns how many outbox rows were queued. It returns 0 for a bad ID or operation, a schema
    ''' failure, a non-master database, or an upsert whose payload could not be built.
    ''' </summary>
    Public Function QueueCustomerMasterSyncForAllBranches(connectionString As String, customerDbId As Integer, operationType As String, Optional changedBy As String = "", Optional notes As String = "", Optional payloadJson As String = "") As Integer
        If customerDbId <= 0 OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0
        ' Only the master node fans changes out, so a database that received a change does not
        ' queue it again.
        If Not EnsureBranchSyncSchema(connectionString) OrElse Not IsCurrentDatabaseMasterNode(connectionString) Then Return 0

        ' Normalizing lets input such as " upsert" match the upper-case constants.
        Dim normalizedOperation = operationType.Trim().ToUpperInvariant()
        ' A caller may pass prebuilt JSON. Only an upsert builds its own payload, so a delete is
        ' queued with whatever JSON the caller gave, even an empty string.
        If payloadJson = "" AndAlso normalizedOperation = CustomerMasterOperationUpsert Then
            payloadJson = CreateCustomerMasterSyncPayload(connectionString, customerDbId)
        End If
        If normalizedOperation = CustomerMasterOperationUpsert AndAlso payloadJson = "" Then Return 0

        Dim queued As Integer = 0
        ' Targets with no warehouse ID or a blank server address are skipped and are not counted.
        For Each target In GetExternalReplicationTargets(connectionString)
            If target Is Nothing OrElse target.WarehouseID <= 0 OrElse target.ServerAddress.Trim() = "" Then Continue For

            Dim syncID = QueueSyncOutbox(connectionString, CustomerMasterEntityType, customerDbId.ToString(), normalizedOperation, payloadJson, 0, "MASTER", target.WarehouseID, target.WarehouseName, target.ServerAddress)
            ' Only a positive outbox ID counts as queued. A target whose row is not queued does
            ' not stop the loop.
            If syncID > 0 Then
                queued += 1
            End If
        Next

        ' The change log gets one entry per call, not one per target, and only when at least one
        ' target was queued. Its source label is "Customer" for deletes and "CustomerCard"
        ' otherwise.
        If queued > 0 Then
            AddMasterChangeLog(connectionString, CustomerMasterEntityType, customerDbId.ToString(), normalizedOperation, payloadJson, If(normalizedOperation = CustomerMasterOperationDelete, "Customer", "CustomerCard"), changedBy, notes)
        End If
        Return queued
    End Function

    ''' <summary>
    ''' Returns False when the input is rejected: a blank argument, a schema failure, unreadable
    ''' JSON or an ID of zero or less. A database error is rolled back and rethrown instead, so
    ''' callers can tell a rejected payload from a failed write.
    ''' </summary>
    Public Function ApplyCustomerMasterSyncPayload(connectionString As String, payloadJson As String, operationType As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(operationType) Then Return False
        If Not EnsureCustomerSchema(connectionString) Then Return False
        Dim normalizedOperation = operationType.Trim().ToUpperInvariant()

        Dim payload As CustomerMasterSyncPayload = Nothing
        ' Unparseable JSON is swallowed and leads to False. Even a delete needs a payload, because
        ' the ID comes from it.
        If payloadJson <> "" Then
            Try
                payload = JsonConvert.DeserializeObject(Of CustomerMasterSyncPayload)(payloadJson)
            Catch
                payload = Nothing
            End Try
        End If
        If payload Is Nothing OrElse payload.ID <= 0 Then Return False
        ' The address table is only required when the payload actually carries an address list.
        If payload.Addresses IsNot Nothing AndAlso Not EnsureCustomerAddressSchema(connectionString) Then Return False

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The customer row and its addresses share one transaction, so they commit or roll
            ' back together.
            Using tx = cn.BeginTransaction()
                Try
                    ' A delete uses only payload.ID and ignores every other field.
                    If normalizedOperation = CustomerMasterOperationDelete Then
                        Using cmd As New SqlCommand("DELETE FROM dbo.Customer WHERE ID=@ID", cn, tx)
                            cmd.Parameters.AddWithValue("@ID", payload.ID)
                            cmd.ExecuteNonQuery()
                        End Using
                        tx.Commit()
                        Return True
                    End If

                    ' The existence check picks UPDATE or INSERT. Either way the row keeps the
                    ' master's ID, so later syncs find the same row.
                    Dim exists As Boolean
                    Using cmd As New SqlCommand("SELECT TOP 1 1 FROM dbo.Customer WHERE ID=@ID", cn, tx)
                        cmd.Parameters.AddWithValue("@ID", payload.ID)
                        exists = cmd.ExecuteScalar() IsNot Nothing
                    End Using
                    ' Photo starts as NULL, so a blank PhotoBase64 clears any stored photo on
                    ' update.
                    Dim photo As Object = DBNull.Value
                    If payload.PhotoBase64.Trim() <> "" Then
                        photo = Convert.FromBase64String(payload.PhotoBase64)
                    End If
                    ' UPDATE and INSERT use the same parameter names, so the single parameter
                    ' block below serves both.
                    Dim sql As String
                    If exists Then
                        sql = "UPDATE dbo.Customer SET
    CustomerID=@CustomerID,
    [Name]=@Name,
    Gender=@Gender,
    Address=@Address,
    City=@City,
    ContactNo=@ContactNo,
    EmailID=@EmailID,
    Remarks=@Remarks,
    State=@State,
    ZipCode=@ZipCode,
    Photo=@Photo,
    OpeningBalance=@OpeningBalance,
    OpeningBalanceType=@OpeningBalanceType,
    CustomerType=@CustomerType,
    CustomerSubType=@CustomerSubType,
    CustomerClassification=@CustomerClassification,
    SellAtCost=@SellAtCost, AdditionalDiscountPercent=@AdditionalDiscountPercent
WHERE ID=@ID"
                    Else
                        sql = "INSERT INTO dbo.Customer
    (ID, CustomerID, [Name], Gender, Address, City, ContactNo, EmailID, Remarks, State, ZipCode, Photo, OpeningBalance, OpeningBalanceType, CustomerType, CustomerSubType, CustomerClassification, SellAtCost, AdditionalDiscountPercent)
VALUES
    (@ID, @CustomerID, @Name, @Gender, @Address, @City, @ContactNo, @EmailID, @Remarks, @State, @ZipCode, @Photo, @OpeningBalance, @OpeningBalanceType, @CustomerType, @CustomerSubType, @CustomerClassification, @SellAtCost, @AdditionalDiscountPercent)"
                    End If
                    Using cmd As New SqlCommand(sql, cn, tx)
                        cmd.Parameters.AddWithValue("@ID", payload.ID)
                        cmd.Parameters.AddWithValue("@CustomerID", payload.CustomerID.Trim())
                        cmd.Parameters.AddWithValue("@Name", payload.Name.Trim())
                        ' DbNullableText turns blank text into NULL and cuts it to the column
                        ' length. A length of -1 means no cut.
                        cmd.Parameters.AddWithValue("@Gender", DbNullableText(payload.Gender, 20))
                        cmd.Parameters.AddWithValue("@Address", DbNullableText(payload.Address, -1))
                        cmd.Parameters.AddWithValue("@City", DbNullableText(payload.City, 100))
                        cmd.Parameters.AddWithValue("@ContactNo", DbNullableText(payload.ContactNo, 50))
                        cmd.Parameters.AddWithValue("@EmailID", DbNullableText(payload.EmailID, 100))
                        cmd.Parameters.AddWithValue("@Remarks", DbNullableText(payload.Remarks, -1))
                        cmd.Parameters.AddWithValue("@State", DbNullableText(payload.State, 100))
                        cmd.Parameters.AddWithValue("@ZipCode", DbNullableText(payload.ZipCode, 50))
                        ' The photo parameter is given its type explicitly, so a NULL value is
                        ' still sent as binary that the image column accepts.
                        cmd.Parameters.Add("@Photo", SqlDbType.Image).Value = photo
                        cmd.Parameters.AddWithValue("@OpeningBalance", payload.OpeningBalance)
                        cmd.Parameters.AddWithValue("@OpeningBalanceType", DbNullableText(payload.OpeningBalanceType, 50))
                        cmd.Parameters.AddWithValue("@CustomerType", If(payload.CustomerType.Trim() = "", "Regular", payload.CustomerType.Trim()))
                        cmd.Parameters.AddWithValue("@CustomerSubType", DbNullableText(payload.CustomerSubType, 50))
                        cmd.Parameters.AddWithValue("@CustomerClassification", NormalizeCustomerClassification(payload.CustomerClassification))
                        cmd.Parameters.AddWithValue("@SellAtCost", payload.SellAtCost)
                        ' Selling at cost forces the extra discount to zero. Otherwise the
                        ' discount is clamped to 0–100, so 120 becomes 100 and -5 becomes 0.
                        cmd.Parameters.AddWithValue("@AdditionalDiscountPercent", If(payload.SellAtCost, 0D, Math.Max(0D, Math.Min(100D, payload.AdditionalDiscountPercent))))
                        cmd.ExecuteNonQuery()
                    End Using
                    ' Addresses are written on the same connection and transaction, so an address
                    ' failure also undoes the customer write.
                    CustomerAddressHelper.ApplySyncedCustomerAddresses(cn, tx, payload.ID, payload.Addresses)
                    tx.Commit()
                    Return True
                Catch
                    ' Rolling back before rethrowing leaves no half-applied customer behind.
                    tx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing for an ID of zero or less, a schema failure, or a missing row. Otherwise it
    ''' returns a fully populated payload, addresses included.
    ''' </summary>
    Private Function LoadCustomerMasterSyncPayload(connectionString As String, customerDbId As Integer) As CustomerMasterSyncPayload
        If customerDbId <= 0 Then Return Nothing
        If Not EnsureCustomerSchema(connectionString) Then Return Nothing

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' ISNULL supplies the same defaults as the payload class, and RTRIM plus the later
            ' Trim strip spaces from both ends of each value.
            Using cmd As New SqlCommand("
SELECT TOP 1
    ID,
    RTRIM(ISNULL(CustomerID, N'')) AS CustomerID,
    RTRIM(ISNULL([Name], N'')) AS CustomerName,
    RTRIM(ISNULL(Gender, N'')) AS Gender,
    RTRIM(ISNULL(Address, N'')) AS Address,
    RTRIM(ISNULL(City, N'')) AS City,
    RTRIM(ISNULL(ContactNo, N'')) AS ContactNo,
    RTRIM(ISNULL(EmailID, N'')) AS EmailID,
    RTRIM(ISNULL(Remarks, N'')) AS Remarks,
    RTRIM(ISNULL([State], N'')) AS [State],
    RTRIM(ISNULL(ZipCode, N'')) AS ZipCode,
    Photo,
    ISNULL(OpeningBalance, 0) AS OpeningBalance,
    RTRIM(ISNULL(OpeningBalanceType, N'')) AS OpeningBalanceType,
    RTRIM(ISNULL(CustomerType, N'Regular')) AS CustomerType,
    RTRIM(ISNULL(CustomerSubType, N'')) AS CustomerSubType,
    RTRIM(ISNULL(CustomerClassification, N'D')) AS CustomerClassification,
    ISNULL(SellAtCost,0) AS SellAtCost, ISNULL(AdditionalDiscountPercent,0) AS AdditionalDiscountPercent
FROM dbo.Customer
WHERE ID=@ID", cn)
                ' ID is the database key. CustomerID is a separate text field carried in the
                ' payload.
                cmd.Parameters.AddWithValue("@ID", customerDbId)
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        ' Classification is normalized on read, so a stored "b " becomes "B" and
                        ' an unknown "X" becomes "D".
                        Dim payload As New CustomerMasterSyncPayload With {
                            .ID = Convert.ToInt32(reader("ID")),
                            .CustomerID = reader("CustomerID").ToString().Trim(),
                            .Name = reader("CustomerName").ToString().Trim(),
                            .Gender = reader("Gender").ToString().Trim(),
                            .Address = reader("Address").ToString().Trim(),
                            .City = reader("City").ToString().Trim(),
                            .ContactNo = reader("ContactNo").ToString().Trim(),
                            .EmailID = reader("EmailID").ToString().Trim(),
                            .Remarks = reader("Remarks").ToString().Trim(),
                            .State = reader("State").ToString().Trim(),
                            .ZipCode = reader("ZipCode").ToString().Trim(),
                            .OpeningBalance = Convert.ToDecimal(reader("OpeningBalance")),
                            .OpeningBalanceType = reader("OpeningBalanceType").ToString().Trim(),
                            .CustomerType = reader("CustomerType").ToString().Trim(),
                            .CustomerSubType = reader("CustomerSubType").ToString().Trim(),
                            .CustomerClassification = NormalizeCustomerClassification(reader("CustomerClassification").ToString().Trim()),
                            .SellAtCost = Convert.ToBoolean(reader("SellAtCost")),
                            .AdditionalDiscountPercent = Convert.ToDecimal(reader("AdditionalDiscountPercent"))
                        }
                        ' The photo is only encoded when the column holds bytes, so a NULL photo
                        ' leaves PhotoBase64 empty.
                        If reader("Photo") IsNot DBNull.Value Then
                            payload.PhotoBase64 = Convert.ToBase64String(CType(reader("Photo"), Byte()))
                        End If
                        ' Addresses are loaded through the connection string rather than this open
                        ' connection and reader.
                        payload.Addresses = CustomerAddressHelper.LoadSavedCustomerAddresses(connectionString, customerDbId)
                        Return payload
                    End If
                End Using
            End Using
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Trims the text and returns NULL when it is blank, otherwise cuts it to maxLength. For
    ''' example, "  Pune  " with 100 gives "Pune", "   " gives NULL, and a 150-character city with
    ''' 100 keeps the first 100 characters.
    ''' </summary>
    Private Function DbNullableText(value As String, maxLength As Integer) As Object
        Dim text = If(value, "").Trim()
        If text = "" Then Return DBNull.Value
        If maxLength > 0 AndAlso text.Length > maxLength Then text = text.Substring(0, maxLength)
        Return text
    End Function

    ''' <summary>
    ''' Accepts A, B, C or D in any case. Anything else, including Nothing or blank, becomes "D".
    ''' </summary>
    Private Function NormalizeCustomerClassification(value As String) As String
        Dim normalized = If(value, "").Trim().ToUpperInvariant()
        Select Case normalized
            Case "A", "B", "C", "D"
                Return normalized
        End Select
        Return "D"
    End Function
End Module
