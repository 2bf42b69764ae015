' Keeps a list of addresses per customer in the CustomerAddress table and copies the chosen
' default into Customer.Address. Each load function and the connection-string save first call
' EnsureCustomerAddressSchema, which creates the table and the InvoiceInfo.DeliveryAddress column
' when they are missing. LoadCustomerAddresses and LoadCustomerAddressesByCode read rows by
' SortOrder, then AddressID. When a customer has no rows they fall back to the single
' Customer.Address text, and they run the result through NormalizeAddresses so that exactly one
' entry is the default. Writes go through ReplaceAddressRows, which deletes and re-inserts the
' customer's rows inside the caller's transaction.
Option Strict On

Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Diagnostics

''' <summary>
''' هيلبر عناوين العملاء المتعددة — يعتمد على CustomerAddress (مربوط بـ Customer.ID عبر CustomerDbID).
''' عند حفظ العناوين يُحدَّث Customer.Address بالعنوان الافتراضي ليبقى متوافقاً مع الفواتير والمزامنة والتقارير.
''' </summary>
Public Module CustomerAddressHelper

    ''' <summary>
    ''' These widths are used by Cut to truncate text and to size the NVarChar parameters. They
    ''' match the NVARCHAR sizes in the CREATE TABLE below, so changing one means changing the DDL
    ''' as well.
    ''' </summary>
    Public Const AddressMaxLength As Integer = 250
    Public Const LabelMaxLength As Integer = 100
    Public Const PhoneMaxLength As Integer = 50

    ''' <summary>
    ''' Returns True without touching the database once the cache reports CustomerAddress ready for
    ''' this connection string. Otherwise it runs DDL guarded by OBJECT_ID and COL_LENGTH checks, so
    ''' repeated runs create nothing twice. Failures are traced and returned as False instead of
    ''' thrown, and the cache is marked only after the batch succeeds.
    ''' </summary>
    Public Function EnsureCustomerAddressSchema(connectionString As String) As Boolean
        If SchemaReadyCache.IsSchemaReady("CustomerAddress", connectionString) Then
            Return True
        End If

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.CustomerAddress', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.CustomerAddress
    (
        AddressID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_CustomerAddress PRIMARY KEY,
        CustomerDbID INT NOT NULL,
        Label NVARCHAR(100) NULL,
        AddressText NVARCHAR(250) NOT NULL,
        Phone NVARCHAR(50) NULL,
        IsDefault BIT NOT NULL CONSTRAINT DF_CustomerAddress_IsDefault DEFAULT(0),
        SortOrder INT NOT NULL CONSTRAINT DF_CustomerAddress_SortOrder DEFAULT(0),
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_CustomerAddress_CreatedAt DEFAULT(GETDATE())
    );
    CREATE INDEX IX_CustomerAddress_Customer ON dbo.CustomerAddress(CustomerDbID, SortOrder);
END
IF OBJECT_ID(N'dbo.InvoiceInfo', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.InvoiceInfo', N'DeliveryAddress') IS NULL
    ALTER TABLE dbo.InvoiceInfo ADD DeliveryAddress NVARCHAR(250) NULL;", cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            SchemaReadyCache.MarkSchemaReady("CustomerAddress", connectionString)
            Return True
        Catch ex As Exception
            Trace.TraceError("CustomerAddress schema: {0}", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty list for a non-positive id or when the schema cannot be prepared. Stored
    ''' rows take priority, and the legacy Customer.Address text is used only when there are none.
    ''' </summary>
    Public Function LoadCustomerAddresses(
            connectionString As String,
            customerDbId As Integer) As List(Of CustomerAddressItem)

        Dim result As New List(Of CustomerAddressItem)
        If customerDbId <= 0 OrElse Not EnsureCustomerAddressSchema(connectionString) Then
            Return result
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand("SELECT ISNULL(Label,N''), AddressText, ISNULL(Phone,N''), IsDefault FROM dbo.CustomerAddress WHERE CustomerDbID=@C ORDER BY SortOrder, AddressID", cn)
                cmd.Parameters.AddWithValue("@C", customerDbId)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        result.Add(New CustomerAddressItem With {
                            .Label = rdr.GetString(0).Trim(),
                            .AddressText = rdr.GetString(1).Trim(),
                            .Phone = rdr.GetString(2).Trim(),
                            .IsDefault = rdr.GetBoolean(3)
                        })
                    End While
                End Using
            End Using

            ' This runs on the same open connection after the reader is disposed. A missing
            ' customer makes ExecuteScalar return Nothing, which Convert.ToString turns into an
            ' empty string, so nothing is added.
            If result.Count = 0 Then
                Using cmd As New SqlCommand("SELECT LTRIM(RTRIM(ISNULL(Address,N''))) FROM dbo.Customer WHERE ID=@C", cn)
                    cmd.Parameters.AddWithValue("@C", customerDbId)
                    Dim legacy As String = Convert.ToString(cmd.ExecuteScalar()).Trim()
                    If legacy <> "" Then
                        result.Add(New CustomerAddressItem With {.AddressText = legacy, .IsDefault = True})
                    End If
                End Using
            End If
        End Using

        ' Normalization also trims, truncates and keeps one default. For example, rows flagged
        ' default at positions 1 and 2 leave only position 1 as the default.
        NormalizeAddresses(result)
        Return result
    End Function

    ''' <summary>
    ''' Looks the customer up by the Customer.CustomerID code instead of the row ID. It fetches the
    ''' legacy address and the address rows in a single round trip.
    ''' </summary>
    Public Function LoadCustomerAddressesByCode(
            connectionString As String,
            customerCode As String) As List(Of CustomerAddressItem)

        Dim result As New List(Of CustomerAddressItem)
        Dim code As String = If(customerCode, "").Trim()
        If code = "" OrElse Not EnsureCustomerAddressSchema(connectionString) Then
            Return result
        End If

        Dim legacy As String = ""
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The first branch is tagged with SortOrder -1 so it sorts ahead of the rows
            ' ReplaceAddressRows writes, which start at 0, and so the loop can recognise it. Its
            ' NULL and 0 columns exist only to line up with the second branch.
            Using cmd As New SqlCommand("
SELECT TOP 1 LTRIM(RTRIM(ISNULL(c.Address,N''))), CAST(NULL AS NVARCHAR(100)), CAST(NULL AS NVARCHAR(250)), CAST(NULL AS NVARCHAR(50)), CAST(0 AS BIT), -1 AS SortOrder, 0 AS AddressID
FROM dbo.Customer c WHERE c.CustomerID=@C
UNION ALL
SELECT N'', ISNULL(a.Label,N''), a.AddressText, ISNULL(a.Phone,N''), a.IsDefault, a.SortOrder, a.AddressID
FROM dbo.CustomerAddress a WHERE a.CustomerDbID = (SELECT TOP 1 ID FROM dbo.Customer WHERE CustomerID=@C)
ORDER BY SortOrder, AddressID", cn)
                cmd.Parameters.AddWithValue("@C", code)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        Dim sort As Integer = rdr.GetInt32(5)
                        ' The -1 row is never added to the list. It only supplies the fallback
                        ' text used when there are no address rows.
                        If sort = -1 Then
                            legacy = rdr.GetString(0).Trim()
                        Else
                            result.Add(New CustomerAddressItem With {
                                .Label = rdr.GetString(1).Trim(),
                                .AddressText = rdr.GetString(2).Trim(),
                                .Phone = rdr.GetString(3).Trim(),
                                .IsDefault = rdr.GetBoolean(4)
                            })
                        End If
                    End While
                End Using
            End Using
        End Using

        If result.Count = 0 AndAlso legacy <> "" Then
            result.Add(New CustomerAddressItem With {.AddressText = legacy, .IsDefault = True})
        End If
        NormalizeAddresses(result)
        Return result
    End Function

    ''' <summary>
    ''' Builds delivery text: the address, plus " - ت: " and the phone when a phone is present,
    ''' trimmed and cut to 250 characters. For example, "Main St" with phone "0100" gives "Main St -
    ''' ت: 0100". A long address can push the phone suffix past the cut. A Nothing argument gives an
    ''' empty string.
    ''' </summary>
    Public Function DeliveryText(address As CustomerAddressItem) As String
        If address Is Nothing Then Return ""
        Dim text As String = If(address.AddressText, "").Trim()
        If If(address.Phone, "").Trim() <> "" Then
            text &= " - ت: " & address.Phone.Trim()
        End If
        Return Cut(text, AddressMaxLength)
    End Function

    ''' <summary>
    ''' Changes the list in place. Entries that are Nothing or have blank address text are removed
    ''' first, so the default picked below is always an entry that stays in the list.
    ''' </summary>
    Public Sub NormalizeAddresses(addresses As List(Of CustomerAddressItem))
        If addresses Is Nothing Then Return
        addresses.RemoveAll(Function(a) a Is Nothing OrElse If(a.AddressText, "").Trim() = "")

        ' Cut trims its input and turns Nothing into an empty string. After this loop Label and
        ' Phone are therefore never Nothing, and ReplaceAddressRows can send empty values as NULL.
        For Each a As CustomerAddressItem In addresses
            a.AddressText = Cut(a.AddressText, AddressMaxLength)
            a.Label = Cut(a.Label, LabelMaxLength)
            a.Phone = Cut(a.Phone, PhoneMaxLength)
        Next

        ' Keeps only the first entry flagged as default, and makes the first entry the default if
        ' none is flagged. For example, flags False, True, True become False, True, False, and
        ' flags False, False become True, False.
        Dim hasDefault As Boolean = False
        For Each a As CustomerAddressItem In addresses
            If a.IsDefault AndAlso Not hasDefault Then
                hasDefault = True
            Else
                a.IsDefault = False
            End If
        Next
        If Not hasDefault AndAlso addresses.Count > 0 Then
            addresses(0).IsDefault = True
        End If
    End Sub

    ''' <summary>
    ''' Falls back to the first entry when none is flagged, and to an empty string for Nothing or an
    ''' empty list. After NormalizeAddresses the loop always finds the default.
    ''' </summary>
    Public Function DefaultAddressText(addresses As List(Of CustomerAddressItem)) As String
        If addresses Is Nothing Then Return ""
        For Each a As CustomerAddressItem In addresses
            If a.IsDefault Then Return a.AddressText
        Next
        Return If(addresses.Count > 0, addresses(0).AddressText, "")
    End Function

    ''' <summary>
    ''' The caller owns the connection and transaction and must commit them, and the schema is not
    ''' checked here. A non-positive id throws before anything is written.
    ''' </summary>
    Public Sub SaveCustomerAddresses(
            cn As SqlConnection,
            tr As SqlTransaction,
            customerDbId As Integer,
            addresses As List(Of CustomerAddressItem))

        If customerDbId <= 0 Then
            Throw New InvalidOperationException("رقم العميل غير معروف لحفظ العناوين.")
        End If

        Dim normalized As List(Of CustomerAddressItem) = ReplaceAddressRows(cn, tr, customerDbId, addresses)

        ' The inequality guard skips the write when Customer.Address already holds the default.
        ' With no addresses, @A is an empty string, so a non-empty Address is cleared and a NULL
        ' one is left as it is.
        Using cmd As New SqlCommand("UPDATE dbo.Customer SET Address=@A WHERE ID=@C AND ISNULL(Address,N'') <> @A", cn, tr)
            cmd.Parameters.AddWithValue("@C", customerDbId)
            cmd.Parameters.Add("@A", SqlDbType.NVarChar, AddressMaxLength).Value = DefaultAddressText(normalized)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Prepares the schema, opens its own connection and commits. If the inner save throws, the
    ''' transaction is disposed without Commit and is rolled back.
    ''' </summary>
    Public Sub SaveCustomerAddresses(
            connectionString As String,
            customerDbId As Integer,
            addresses As List(Of CustomerAddressItem))

        If Not EnsureCustomerAddressSchema(connectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول عناوين العملاء.")
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                SaveCustomerAddresses(cn, tr, customerDbId, addresses)
                tr.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Unlike LoadCustomerAddresses, this returns the stored rows exactly as read, with no legacy
    ''' fallback and no normalization. An empty list means there are no saved rows, or the id or
    ''' schema check failed.
    ''' </summary>
    Public Function LoadSavedCustomerAddresses(
            connectionString As String,
            customerDbId As Integer) As List(Of CustomerAddressItem)

        Dim result As New List(Of CustomerAddressItem)
        If customerDbId <= 0 OrElse Not EnsureCustomerAddressSchema(connectionString) Then
            Return result
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand("SELECT ISNULL(Label,N''), AddressText, ISNULL(Phone,N''), IsDefault FROM dbo.CustomerAddress WHERE CustomerDbID=@C ORDER BY SortOrder, AddressID", cn)
                cmd.Parameters.AddWithValue("@C", customerDbId)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        result.Add(New CustomerAddressItem With {
                            .Label = rdr.GetString(0).Trim(),
                            .AddressText = rdr.GetString(1).Trim(),
                            .Phone = rdr.GetString(2).Trim(),
                            .IsDefault = rdr.GetBoolean(3)
                        })
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' يطبّق العناوين المستلمة من المزامنة على دور العناوين داخل المعاملة الحالية.
    ''' </summary>
    Friend Sub ApplySyncedCustomerAddresses(
            cn As SqlConnection,
            tr As SqlTransaction,
            customerDbId As Integer,
            addresses As List(Of CustomerAddressItem))

        ' A Nothing list leaves the existing rows untouched, but an empty list reaches
        ' ReplaceAddressRows and deletes all of them. Customer.Address is not updated on this
        ' path.
        If addresses Is Nothing Then
            Return
        End If
        ReplaceAddressRows(cn, tr, customerDbId, addresses)
    End Sub

    ' يحفظ دور عناوين العميل ويُرجع النسخة المُنقّاة.
    ' ApplySyncedCustomerAddresses يتجاهل القيمة المُرجعة.
    Private Function ReplaceAddressRows(
            cn As SqlConnection,
            tr As SqlTransaction,
            customerDbId As Integer,
            addresses As List(Of CustomerAddressItem)) As List(Of CustomerAddressItem)

        ' Normalizes a copy, so the caller's list keeps its order and membership. The item objects
        ' are shared, though, so they are trimmed and re-flagged in place.
        Dim normalized As New List(Of CustomerAddressItem)(If(addresses, New List(Of CustomerAddressItem)))
        NormalizeAddresses(normalized)

        ' Delete-then-insert replaces the whole set and relies on tr so that a failure partway
        ' through can be rolled back to the old rows. AddressID values are regenerated on every
        ' save.
        Using cmd As New SqlCommand("DELETE FROM dbo.CustomerAddress WHERE CustomerDbID=@C", cn, tr)
            cmd.Parameters.AddWithValue("@C", customerDbId)
            cmd.ExecuteNonQuery()
        End Using

        For i As Integer = 0 To normalized.Count - 1
            Dim item As CustomerAddressItem = normalized(i)
            Using cmd As New SqlCommand("INSERT INTO dbo.CustomerAddress(CustomerDbID, Label, AddressText, Phone, IsDefault, SortOrder) VALUES (@C, @L, @A, @P, @D, @S)", cn, tr)
                cmd.Parameters.AddWithValue("@C", customerDbId)
                cmd.Parameters.Add("@L", SqlDbType.NVarChar, LabelMaxLength).Value = If(item.Label = "", DirectCast(DBNull.Value, Object), item.Label)
                cmd.Parameters.Add("@A", SqlDbType.NVarChar, AddressMaxLength).Value = item.AddressText
                cmd.Parameters.Add("@P", SqlDbType.NVarChar, PhoneMaxLength).Value = If(item.Phone = "", DirectCast(DBNull.Value, Object), item.Phone)
                cmd.Parameters.AddWithValue("@D", item.IsDefault)
                ' SortOrder is the list index, so loads return the addresses in the saved order.
                cmd.Parameters.AddWithValue("@S", i)
                cmd.ExecuteNonQuery()
            End Using
        Next

        Return normalized
    End Function

    ''' <summary>
    ''' Trims before measuring, so surrounding spaces do not count toward maxLength. For example, a
    ''' 260-character value comes back as its first 250 characters.
    ''' </summary>
    Private Function Cut(value As String, maxLength As Integer) As String
        Dim text As String = (If(value, "")).Trim()
        Return If(text.Length > maxLength, text.Substring(0, maxLength), text)
    End Function

End Module
