' Serializes a dbo.Supplier row into JSON keyed by the table's ID. When the current database is
' the master node, it queues that JSON in the branch sync outbox once for each external
' replication target. On a receiving database, ApplySupplierMasterSyncPayload turns a payload back
' into a delete, update or insert of the same ID inside one transaction. Queuing reads the row
' through LoadSupplierMasterSyncPayload unless the caller already supplies JSON. Operation names
' are trimmed and upper-cased on both sides, so " upsert " matches UPSERT. Text written to the
' table passes through DbNullableText, which turns blanks into NULL and cuts values to column
' limits.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' Outbox serialization for <c>dbo.Supplier</c>. Rows use <c>Supplier.ID</c> as the sync key.
''' </summary>
Public Class SupplierMasterSyncPayload
    Public Property ID As Integer
    Public Property SupplierID As String = ""
    Public Property Name As String = ""
    Public Property Address As String = ""
    Public Property City As String = ""
    Public Property ContactNo As String = ""
    Public Property EmailID As String = ""
    Public Property Remarks As String = ""
    Public Property State As String = ""
    Public Property ZipCode As String = ""
    Public Property TIN As String = ""
    Public Property STNo As String = ""
    Public Property CST As String = ""
    Public Property PAN As String = ""
    Public Property AccountName As String = ""
    Public Property AccountNumber As String = ""
    Public Property Bank As String = ""
    Public Property BranchName As String = ""
    Public Property IFSCCode As String = ""
    ''' <summary>
    ''' This is a non-nullable decimal, so a NULL balance in the table travels as 0 because the load
    ''' query wraps it in ISNULL.
    ''' </summary>
    Public Property OpeningBalance As Decimal
    Public Property OpeningBalanceType As String = ""
End Class

Public Module SupplierMasterSyncHelper
    ''' <summary>
    ''' Written as the entity type on every outbox row and change-log entry that this module
    ''' creates.
    ''' </summary>
    Public Const SupplierMasterEntityType As String = "SupplierMaster"
    Public Const SupplierMasterOperationUpsert As String = "UPSERT"
    Public Const SupplierMasterOperationDelete As String = "DELETE"

    ''' <summary>
    ''' Returns "" when the ID is not positive or no row matches. The queue method treats "" as
    ''' "nothing to send".
    ''' </summary>
    Public Function CreateSupplierMasterSyncPayload(connectionString As String, supplierDbId As Integer) As String
        Dim payload = LoadSupplierMasterSyncPayload(connectionString, supplierDbId)
        If payload Is Nothing Then Return ""
        Return JsonConvert.SerializeObject(payload)
    End Function

    Public Function QueueSupplierMasterSyncForAllBranches(connectionString As String,
                                                          supplierDbId As Integer,
                                                          operationType As String,
                                                          Optional changedBy As String = "",
                                                          Optional notes As String = "",
                                                          Optional payloadJson As String = "") As Integer
        ' A non-positive ID or a blank operation queues nothing and returns 0.
        If supplierDbId <= 0 OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0
        ' Only a database that has the sync schema and reports itself as the master node fans
        ' changes out. On any other node the call returns 0 without touching the outbox.
        If Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) OrElse Not BranchSyncHelper.IsCurrentDatabaseMasterNode(connectionString) Then Return 0

        Dim normalizedOperation As String = operationType.Trim().ToUpperInvariant()
        ' Only an UPSERT builds its own payload. A DELETE keeps whatever JSON the caller passed,
        ' which may be "".
        If payloadJson = "" AndAlso normalizedOperation = SupplierMasterOperationUpsert Then
            payloadJson = CreateSupplierMasterSyncPayload(connectionString, supplierDbId)
        End If
        ' An UPSERT for a supplier row that no longer exists gives an empty payload, so nothing is
        ' queued.
        If normalizedOperation = SupplierMasterOperationUpsert AndAlso payloadJson = "" Then Return 0

        Dim totalQueued As Integer = 0
        For Each warehouse As ExternalWarehouseSyncTarget In BranchSyncHelper.GetExternalReplicationTargets(connectionString)
            ' Targets with no positive warehouse ID or a blank server address are skipped rather
            ' than queued.
            If warehouse Is Nothing OrElse warehouse.WarehouseID <= 0 OrElse warehouse.ServerAddress.Trim() = "" Then Continue For
            Dim queuedId = BranchSyncHelper.QueueSyncOutbox(connectionString,
                                                             SupplierMasterEntityType,
                                                             supplierDbId.ToString(),
                                                             normalizedOperation,
                                                             payloadJson,
                                                             0,
                                                             "MASTER",
                                                             warehouse.WarehouseID,
                                                             warehouse.WarehouseName,
                                                             warehouse.ServerAddress)
            ' Counts only the targets whose outbox insert returned a positive ID. For example,
            ' with three targets where one has a blank address and one insert returns 0, the call
            ' returns 1.
            If queuedId > 0 Then totalQueued += 1
        Next

        ' The change log gets a single entry per call, not one per target, and only when at least
        ' one outbox row was created. DELETE is logged under "Supplier" and every other operation
        ' under "SupplierCard".
        If totalQueued > 0 Then
            BranchSyncHelper.AddMasterChangeLog(connectionString,
                                                SupplierMasterEntityType,
                                                supplierDbId.ToString(),
                                                normalizedOperation,
                                                payloadJson,
                                                If(normalizedOperation = SupplierMasterOperationDelete, "Supplier", "SupplierCard"),
                                                changedBy,
                                                notes)
        End If
        Return totalQueued
    End Function

    Public Function ApplySupplierMasterSyncPayload(connectionString As String,
                                                    payloadJson As String,
                                                    operationType As String) As Boolean
        ' A blank connection string or operation returns False before any parsing or database
        ' work.
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(operationType) Then Return False

        Dim normalizedOperation As String = operationType.Trim().ToUpperInvariant()
        Dim payload As SupplierMasterSyncPayload = Nothing
        ' An empty payload and JSON that fails to parse both leave payload as Nothing. A parse
        ' error is swallowed here instead of thrown.
        If payloadJson <> "" Then
            Try
                payload = JsonConvert.DeserializeObject(Of SupplierMasterSyncPayload)(payloadJson)
            Catch
                payload = Nothing
            End Try
        End If

        ' Without a positive ID in the payload there is no row key, so even a DELETE needs JSON
        ' that carries the ID.
        If payload Is Nothing OrElse payload.ID <= 0 Then Return False

        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using trn = conn.BeginTransaction()
                Try
                    ' Only DELETE is matched explicitly. Any other operation name falls through to
                    ' the update-or-insert path below.
                    If normalizedOperation = SupplierMasterOperationDelete Then
                        Using cmd As New SqlCommand("DELETE FROM dbo.Supplier WHERE ID=@ID", conn, trn)
                            cmd.Parameters.AddWithValue("@ID", payload.ID)
                            cmd.ExecuteNonQuery()
                        End Using
                        trn.Commit()
                        Return True
                    End If

                    Dim exists As Boolean
                    ' The existence check runs inside the same transaction as the write that
                    ' follows, so the choice between UPDATE and INSERT is made on the
                    ' transaction's view of the row.
                    Using ec As New SqlCommand("SELECT TOP 1 1 FROM dbo.Supplier WHERE ID=@ID", conn, trn)
                        ec.Parameters.AddWithValue("@ID", payload.ID)
                        exists = (ec.ExecuteScalar() IsNot Nothing)
                    End Using

                    Dim sql As String
                    If exists Then
                        sql = "UPDATE dbo.Supplier SET
    SupplierID=@SupplierID,
    [Name]=@Name,
    Address=@Address,
    City=@City,
    ContactNo=@ContactNo,
    EmailID=@EmailID,
    Remarks=@Remarks,
    State=@State,
    ZipCode=@ZipCode,
    TIN=@TIN,
    STNo=@STNo,
    CST=@CST,
    PAN=@PAN,
    AccountName=@AccountName,
    AccountNumber=@AccountNumber,
    Bank=@Bank,
    Branch=@Branch,
    IFSCCode=@IFSCCode,
    OpeningBalance=@OpeningBalance,
    OpeningBalanceType=@OpeningBalanceType
WHERE ID=@ID"
                    Else
                        ' The insert supplies ID explicitly, so the receiving row keeps the same
                        ' key as the master row and later updates and deletes find it.
                        sql = "INSERT INTO dbo.Supplier
    (ID, SupplierID, [Name], Address, City, ContactNo, EmailID, Remarks, State, ZipCode, TIN, STNo, CST, PAN, AccountName, AccountNumber, Bank, Branch, IFSCCode, OpeningBalance, OpeningBalanceType)
VALUES
    (@ID, @SupplierID, @Name, @Address, @City, @ContactNo, @EmailID, @Remarks, @State, @ZipCode, @TIN, @STNo, @CST, @PAN, @AccountName, @AccountNumber, @Bank, @Branch, @IFSCCode, @OpeningBalance, @OpeningBalanceType)"
                    End If

                    Using cmd As New SqlCommand(sql, conn, trn)
                        ' SupplierID and Name are only trimmed, so blanks are stored as empty
                        ' strings. The other text columns go through DbNullableText with
                        ' per-column limits, where -1 means no cut.
                        cmd.Parameters.AddWithValue("@ID", payload.ID)
                        cmd.Parameters.AddWithValue("@SupplierID", payload.SupplierID.Trim())
                        cmd.Parameters.AddWithValue("@Name", payload.Name.Trim())
                        cmd.Parameters.AddWithValue("@Address", DbNullableText(payload.Address, -1))
                        cmd.Parameters.AddWithValue("@City", DbNullableText(payload.City, 100))
                        cmd.Parameters.AddWithValue("@ContactNo", DbNullableText(payload.ContactNo, 50))
                        cmd.Parameters.AddWithValue("@EmailID", DbNullableText(payload.EmailID, 100))
                        cmd.Parameters.AddWithValue("@Remarks", DbNullableText(payload.Remarks, -1))
                        cmd.Parameters.AddWithValue("@State", DbNullableText(payload.State, 100))
                        cmd.Parameters.AddWithValue("@ZipCode", DbNullableText(payload.ZipCode, 50))
                        cmd.Parameters.AddWithValue("@TIN", DbNullableText(payload.TIN, 50))
                        cmd.Parameters.AddWithValue("@STNo", DbNullableText(payload.STNo, 50))
                        cmd.Parameters.AddWithValue("@CST", DbNullableText(payload.CST, 50))
                        cmd.Parameters.AddWithValue("@PAN", DbNullableText(payload.PAN, 50))
                        cmd.Parameters.AddWithValue("@AccountName", DbNullableText(payload.AccountName, 100))
                        cmd.Parameters.AddWithValue("@AccountNumber", DbNullableText(payload.AccountNumber, 50))
                        cmd.Parameters.AddWithValue("@Bank", DbNullableText(payload.Bank, 100))
                        ' The payload's BranchName maps back to the table's Branch column,
                        ' mirroring the alias used when loading.
                        cmd.Parameters.AddWithValue("@Branch", DbNullableText(payload.BranchName, 100))
                        cmd.Parameters.AddWithValue("@IFSCCode", DbNullableText(payload.IFSCCode, 50))
                        ' OpeningBalance is written as a plain decimal, so 0 is stored as 0 and
                        ' never as NULL.
                        cmd.Parameters.AddWithValue("@OpeningBalance", payload.OpeningBalance)
                        cmd.Parameters.AddWithValue("@OpeningBalanceType", DbNullableText(payload.OpeningBalanceType, 50))
                        cmd.ExecuteNonQuery()
                    End Using
                    trn.Commit()
                    Return True
                Catch
                    trn.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-positive ID or a missing row. Otherwise it returns one payload
    ''' built from the row with that ID.
    ''' </summary>
    Private Function LoadSupplierMasterSyncPayload(connectionString As String,
                                                   supplierDbId As Integer) As SupplierMasterSyncPayload
        If supplierDbId <= 0 Then Return Nothing
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' ISNULL and RTRIM make every text column a non-null, right-trimmed string. The Trim
            ' calls below also strip leading spaces, so the payload never carries NULLs or
            ' padding.
            Using cmd As New SqlCommand("
SELECT TOP 1
    ID,
    RTRIM(ISNULL(SupplierID, N'')) AS SupplierID,
    RTRIM(ISNULL([Name], N'')) AS SupplierName,
    RTRIM(ISNULL(Address, N'')) AS Address,
    RTRIM(ISNULL(City, N'')) AS City,
    RTRIM(ISNULL(ContactNo, N'')) AS ContactNo,
    RTRIM(ISNULL(EmailID, N'')) AS EmailID,
    RTRIM(ISNULL(Remarks, N'')) AS Remarks,
    RTRIM(ISNULL([State], N'')) AS [State],
    RTRIM(ISNULL(ZipCode, N'')) AS ZipCode,
    RTRIM(ISNULL(TIN, N'')) AS TIN,
    RTRIM(ISNULL(STNo, N'')) AS STNo,
    RTRIM(ISNULL(CST, N'')) AS CST,
    RTRIM(ISNULL(PAN, N'')) AS PAN,
    RTRIM(ISNULL(AccountName, N'')) AS AccountName,
    RTRIM(ISNULL(AccountNumber, N'')) AS AccountNumber,
    RTRIM(ISNULL(Bank, N'')) AS Bank,
    RTRIM(ISNULL(Branch, N'')) AS BranchName,
    RTRIM(ISNULL(IFSCCode, N'')) AS IFSCCode,
    ISNULL(OpeningBalance, 0) AS OpeningBalance,
    RTRIM(ISNULL(OpeningBalanceType, N'')) AS OpeningBalanceType
FROM dbo.Supplier
WHERE ID=@ID", conn)
                cmd.Parameters.AddWithValue("@ID", supplierDbId)
                Using r = cmd.ExecuteReader()
                    If r.Read() Then
                        Return New SupplierMasterSyncPayload With {
                            .ID = Convert.ToInt32(r("ID")),
                            .SupplierID = r("SupplierID").ToString().Trim(),
                            .Name = r("SupplierName").ToString().Trim(),
                            .Address = r("Address").ToString().Trim(),
                            .City = r("City").ToString().Trim(),
                            .ContactNo = r("ContactNo").ToString().Trim(),
                            .EmailID = r("EmailID").ToString().Trim(),
                            .Remarks = r("Remarks").ToString().Trim(),
                            .State = r("State").ToString().Trim(),
                            .ZipCode = r("ZipCode").ToString().Trim(),
                            .TIN = r("TIN").ToString().Trim(),
                            .STNo = r("STNo").ToString().Trim(),
                            .CST = r("CST").ToString().Trim(),
                            .PAN = r("PAN").ToString().Trim(),
                            .AccountName = r("AccountName").ToString().Trim(),
                            .AccountNumber = r("AccountNumber").ToString().Trim(),
                            .Bank = r("Bank").ToString().Trim(),
                            .BranchName = r("BranchName").ToString().Trim(),
                            .IFSCCode = r("IFSCCode").ToString().Trim(),
                            .OpeningBalance = Convert.ToDecimal(r("OpeningBalance")),
                            .OpeningBalanceType = r("OpeningBalanceType").ToString().Trim()
                        }
                    End If
                End Using
            End Using
        End Using
        ' Reached when no row matched the ID.
        Return Nothing
    End Function

    ''' <summary>
    ''' Trims the value, treats Nothing and whitespace as DBNull, and cuts to maxLength only when
    ''' maxLength is positive. For example, "  North  " with limit 100 gives "North", a
    ''' 120-character value with limit 100 keeps its first 100 characters, "   " gives DBNull, and
    ''' any length with -1 stays whole.
    ''' </summary>
    Private Function DbNullableText(value As String, maxLength As Integer) As Object
        Dim s As String = If(value, "").Trim()
        If s = "" Then Return DBNull.Value
        If maxLength > 0 AndAlso s.Length > maxLength Then s = s.Substring(0, maxLength)
        Return s
    End Function
End Module
