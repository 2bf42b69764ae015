' Manages supplier stopping and soft deletion through two flag columns on dbo.Supplier, which are
' added on demand. TryDeleteSupplierWithChecks is the flow that ties it together: it ensures the
' columns, asks GetSupplierMovementReason whether any record references the supplier, then either
' offers to stop the supplier or confirms a soft delete, and logs the action. SetSupplierStopped
' and SetSupplierDeleted each ensure the schema first and then run a single parameterized update.
Imports System.Data.SqlClient

Public Module SupplierStatusHelper
    ''' <summary>
    ''' This is one flag for the whole process, whatever the connection string. It is set only after
    ''' the ALTER batch succeeds, so a failed attempt is retried on the next call.
    ''' </summary>
    Private _supplierStatusSchemaReady As Boolean

    Public Sub EnsureSupplierStatusSchema(connectionString As String)
        If _supplierStatusSchemaReady OrElse String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' COL_LENGTH returns NULL only when the column is missing, so each ALTER runs at most
            ' once. The 0 defaults leave existing suppliers neither stopped nor deleted.
            Using cmd As New SqlCommand("IF COL_LENGTH('dbo.Supplier','IsStopped') IS NULL ALTER TABLE dbo.Supplier ADD IsStopped BIT NOT NULL CONSTRAINT DF_Supplier_IsStopped DEFAULT(0);" & vbCrLf &
                                        "IF COL_LENGTH('dbo.Supplier','IsDeleted') IS NULL ALTER TABLE dbo.Supplier ADD IsDeleted BIT NOT NULL CONSTRAINT DF_Supplier_IsDeleted DEFAULT(0);", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        _supplierStatusSchemaReady = True
    End Sub

    ''' <summary>
    ''' Checks run in list order, and the first one that finds a row returns its label for the user
    ''' message. Optional tables are guarded by OBJECT_ID; when one is absent the batch returns no
    ''' result set and ExecuteScalar gives Nothing.
    ''' </summary>
    Public Function GetSupplierMovementReason(connectionString As String, supplierId As Integer, supplierCode As String) As String
        Dim checks = New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("فواتير مشتريات", "SELECT TOP 1 1 FROM dbo.Stock WHERE SupplierID=@ID"),
            New KeyValuePair(Of String, String)("دفعات للمورد", "IF OBJECT_ID(N'dbo.Payment',N'U') IS NOT NULL SELECT TOP 1 1 FROM dbo.Payment WHERE SupplierID=@ID"),
            New KeyValuePair(Of String, String)("حركات أو رصيد افتتاحي في كشف حساب المورد", "IF OBJECT_ID(N'dbo.SupplierLedgerBook',N'U') IS NOT NULL SELECT TOP 1 1 FROM dbo.SupplierLedgerBook WHERE @Code<>'' AND LTRIM(RTRIM(ISNULL(PartyID,'')))=@Code AND (ISNULL(Debit,0)<>0 OR ISNULL(Credit,0)<>0)"),
            New KeyValuePair(Of String, String)("حركات مالية (صرف وتوريد)", "IF OBJECT_ID(N'dbo.FinanceMovement',N'U') IS NOT NULL SELECT TOP 1 1 FROM dbo.FinanceMovement WHERE (FromTypeKey=N'SUPPLIER' AND (FromEntityID=@ID OR (@Code<>'' AND LTRIM(RTRIM(ISNULL(FromEntityCode,'')))=@Code))) OR (ToTypeKey=N'SUPPLIER' AND (ToEntityID=@ID OR (@Code<>'' AND LTRIM(RTRIM(ISNULL(ToEntityCode,'')))=@Code)))"),
            New KeyValuePair(Of String, String)("قيود على حسابه في شجرة الحسابات", "IF OBJECT_ID(N'dbo.AccountingPartyAccount',N'U') IS NOT NULL SELECT TOP 1 1 FROM dbo.AccountingPartyAccount p JOIN dbo.AccountingJournalLine l ON l.AccountID=p.AccountID WHERE p.PartyType=N'SUPPLIER' AND p.PartyID=@ID")}
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            For Each check In checks
                Using cmd As New SqlCommand(check.Value, conn)
                    cmd.Parameters.AddWithValue("@ID", supplierId)
                    ' The code is trimmed, and an empty code turns off the code-based matches
                    ' through @Code<>'', leaving only the ID matches.
                    cmd.Parameters.AddWithValue("@Code", If(supplierCode, "").Trim)
                    Dim result = cmd.ExecuteScalar()
                    If result IsNot Nothing AndAlso Not Object.Equals(result, DBNull.Value) Then Return check.Key
                End Using
            Next
        End Using
        ' An empty string means no referencing record was found.
        Return ""
    End Function

    Public Sub SetSupplierStopped(connectionString As String, supplierId As Integer, stopped As Boolean)
        EnsureSupplierStatusSchema(connectionString)
        ExecuteSupplierStatusUpdate(connectionString, "UPDATE dbo.Supplier SET IsStopped=@Value WHERE ID=@ID", supplierId, stopped)
    End Sub

    Public Sub SetSupplierDeleted(connectionString As String, supplierId As Integer, deleted As Boolean)
        EnsureSupplierStatusSchema(connectionString)
        ExecuteSupplierStatusUpdate(connectionString, "UPDATE dbo.Supplier SET IsDeleted=@Value WHERE ID=@ID", supplierId, deleted)
    End Sub

    Private Sub ExecuteSupplierStatusUpdate(connectionString As String, sql As String, supplierId As Integer, value As Boolean)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand(sql, conn)
                cmd.Parameters.AddWithValue("@Value", value)
                cmd.Parameters.AddWithValue("@ID", supplierId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function TryDeleteSupplierWithChecks(owner As System.Windows.Forms.IWin32Window, connectionString As String, supplierId As Integer, supplierCode As String, supplierName As String, userId As String) As Boolean
        ' A non-positive id returns False before any database work or prompt.
        If supplierId <= 0 Then Return False
        EnsureSupplierStatusSchema(connectionString)
        Dim reason = GetSupplierMovementReason(connectionString, supplierId, supplierCode)
        ' For example, a supplier with one purchase row in dbo.Stock gets the first label. The
        ' user is then offered a stop: Yes sets IsStopped=1 and returns True, while No changes
        ' nothing and returns False.
        If reason <> "" Then
            Dim choice = System.Windows.Forms.MessageBox.Show(owner, "لا يمكن حذف المورد «" & supplierName & "» لأن عليه " & reason & "." & vbCrLf & vbCrLf &
                                                                     "تقدر توقف التعامل معه بدل الحذف: مش هيظهر في المشتريات وحساباته هتفضل محفوظة." & vbCrLf &
                                                                     "هل تريد إيقاف التعامل معه الآن؟",
                                                              "حذف مورد", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning)
            If choice <> System.Windows.Forms.DialogResult.Yes Then Return False
            SetSupplierStopped(connectionString, supplierId, True)
            ModFunc.LogFunc(userId, "stopped supplier '" & supplierCode & "' (has movements)")
            Return True
        End If

        ' With no references the row is only flagged IsDeleted=1 rather than removed, which is why
        ' the prompt says it can be restored.
        If System.Windows.Forms.MessageBox.Show(owner, "حذف المورد «" & supplierName & "»؟" & vbCrLf & "تقدر تسترجعه بعد كده من ""إظهار المحذوفين"".", "حذف مورد", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning) <> System.Windows.Forms.DialogResult.Yes Then
            Return False
        End If
        SetSupplierDeleted(connectionString, supplierId, True)
        ModFunc.LogFunc(userId, "deleted supplier '" & supplierCode & "'")
        ' True means the supplier's state changed; False means the user declined or the id was
        ' invalid.
        Return True
    End Function
End Module
