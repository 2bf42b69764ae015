' Identifies the walk-in cash customer in dbo.Customer, matching either its stored code or one of
' several names, and caches the result per connection string. Callers use the cached code to map
' stored codes to the display code "0", to build a SQL IN list of cash codes, and to block certain
' payment methods. EnsureCashCustomer inserts the row when the lookup finds none, fitting the
' insert to whatever columns dbo.Customer has. It then points the lowest-ID Company row at that
' row and clears the cache so the next lookup rereads it. The cache fields are written under one
' lock but read after it is released.
Option Strict On
Option Explicit On

''' <summary>
''' عميل النقدي: كود ID = "0" في الفورم/القوائم.
''' </summary>
Public Module CashCustomerHelper

    Public Const CashCustomerDisplayCode As String = "0"
    Public Const LegacyCashCustomerCode As String = "C-0001"
    Public Const NewCashCustomerCode As String = "CASH"

    ''' <summary>
    ''' Rows with code C-0001 sort first, then CASH, then rows matched only by name, with the lowest
    ''' ID breaking ties; for example, a name match with ID 3 and a CASH row with ID 9 yields ID 9.
    ''' </summary>
    Private Const CashCustomerLookupSql As String =
        "SELECT TOP 1 ID, LTRIM(RTRIM(ISNULL(CustomerID,N''))) " &
        "FROM dbo.Customer " &
        "WHERE LTRIM(RTRIM(ISNULL(CustomerID,N''))) IN (N'C-0001', N'CASH') " &
        "   OR LTRIM(RTRIM(ISNULL([Name],N''))) IN (N'عميل كاش', N'عميل نقدي', N'عميل نقدى', N'نقدي', N'نقدى') " &
        "ORDER BY CASE LTRIM(RTRIM(ISNULL(CustomerID,N''))) WHEN N'C-0001' THEN 0 WHEN N'CASH' THEN 1 ELSE 2 END, ID"

    Private ReadOnly _cashSync As New Object()
    ''' <summary>
    ''' Nothing means not loaded yet; otherwise it holds the connection string the cached values
    ''' came from, so using a different connection string forces a reload.
    ''' </summary>
    Private _cashCacheKey As String = Nothing
    Private _cashRowId As Integer = 0
    Private _cashCode As String = ""

    Public Sub ResetCashCustomerCache()
        SyncLock _cashSync
            _cashCacheKey = Nothing
            _cashRowId = 0
            _cashCode = ""
        End SyncLock
    End Sub

    Private Sub LoadCashCustomer(connectionString As String)
        SyncLock _cashSync
            ' The comparison is ordinal, so two connection strings that differ only in case or
            ' spacing each trigger a reload.
            If _cashCacheKey IsNot Nothing AndAlso String.Equals(_cashCacheKey, connectionString, StringComparison.Ordinal) Then
                Exit Sub
            End If

            Dim rowId As Integer = 0
            Dim customerCode As String = ""
            Try
                Using cn As New SqlClient.SqlConnection(connectionString)
                    cn.Open()
                    Using cmd As New SqlClient.SqlCommand(CashCustomerLookupSql, cn)
                        Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                            ' When no row matches, rowId stays 0 and the code stays "", and these
                            ' are still cached, so later calls do not query again until
                            ' ResetCashCustomerCache runs.
                            If rd.Read() Then
                                rowId = CInt(Val(rd.GetValue(0)))
                                customerCode = Convert.ToString(rd.GetValue(1)).Trim()
                            End If
                        End Using
                    End Using
                End Using
            Catch
                ' A failed query leaves the key and values unchanged, so the next call retries.
                Exit Sub
            End Try

            ' The fields are written only after a successful query, and the key is set last.
            _cashRowId = rowId
            _cashCode = customerCode
            _cashCacheKey = connectionString
        End SyncLock
    End Sub

    Public Function GetCashCustomerRowId(connectionString As String) As Integer
        LoadCashCustomer(connectionString)
        ' The field is read outside the lock, after LoadCashCustomer has returned.
        Return _cashRowId
    End Function

    Public Function GetCashCustomerCode(connectionString As String) As String
        LoadCashCustomer(connectionString)
        Return _cashCode
    End Function

    ''' <summary>
    ''' Null, empty, "0" and C-0001 count as cash without any database access. Any other code, CASH
    ''' included, matches only if it equals the cached stored code, ignoring case.
    ''' </summary>
    Public Function IsCashCustomerCode(code As String) As Boolean
        Dim v As String = If(code, "").Trim()
        If v = "" OrElse v = CashCustomerDisplayCode Then
            Return True
        End If
        If String.Equals(v, LegacyCashCustomerCode, StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        Dim stored As String = GetCashCustomerCode(ModCS.cs)
        Return stored <> "" AndAlso String.Equals(v, stored, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function GetCustomerDisplayCode(storedCode As String) As String
        Dim v As String = If(storedCode, "").Trim()
        ' Empty input returns "" rather than "0", because the v <> "" test skips
        ' IsCashCustomerCode's rule that empty means cash.
        If v <> "" AndAlso IsCashCustomerCode(v) Then
            Return CashCustomerDisplayCode
        End If
        Return v
    End Function

    ''' <summary>
    ''' Builds a comma list for use inside SQL IN (...). The stored code is added only when it
    ''' differs from both fixed codes, with its single quotes doubled; a stored "Cash" adds nothing
    ''' because the comparison ignores case.
    ''' </summary>
    Public Function CashCustomerCodesSqlList() As String
        Dim parts As New List(Of String)() From {"N'C-0001'", "N'CASH'"}
        Dim stored As String = GetCashCustomerCode(ModCS.cs)
        If stored <> "" AndAlso
           Not String.Equals(stored, LegacyCashCustomerCode, StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(stored, NewCashCustomerCode, StringComparison.OrdinalIgnoreCase) Then
            parts.Add("N'" & stored.Replace("'", "''") & "'")
        End If
        Return String.Join(", ", parts)
    End Function

    Public Function IsSourceCashCustomer(code As String, name As String) As Boolean
        Dim c As String = If(code, "").Trim()
        If String.Equals(c, LegacyCashCustomerCode, StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(c, NewCashCustomerCode, StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        ' Unlike IsCashCustomerCode, this needs no database lookup. Replacing ى with ي first lets
        ' both spellings of a name match the fixed list.
        Dim n As String = If(name, "").Trim().Replace("ى", "ي")
        Return n = "عميل كاش" OrElse n = "عميل نقدي" OrElse n = "نقدي" OrElse
               n = "كاش" OrElse n = "عميل نقدا" OrElse n = "نقدا"
    End Function

    Public Function IsPaymentMethodNotAllowedForCashCustomer(paymentMethodCode As Integer) As Boolean
        ' Codes 2, 4 and 5 return True; CashCustomerPaymentBlockedMessage supplies the text to
        ' show in that case.
        Select Case paymentMethodCode
            Case 2, 4, 5
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function CashCustomerPaymentBlockedMessage() As String
        Return "عميل النقدي (كود 0) مينفعش يتعمل له فاتورة آجل أو توصيل أو تعاقد." & vbCrLf &
               "اختار العميل أو سجّله الأول، وبعدين اختار طريقة الدفع."
    End Function

    Public Function EnsureCashCustomer(connectionString As String) As Boolean
        Try
            Using cn As New SqlClient.SqlConnection(connectionString)
                cn.Open()

                Dim rowId As Integer = 0
                Using cmd As New SqlClient.SqlCommand(CashCustomerLookupSql, cn)
                    Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        If rd.Read() Then
                            rowId = CInt(Val(rd.GetValue(0)))
                        End If
                    End Using
                End Using

                ' A row is inserted only when the lookup found nothing, or found an ID of 0 or
                ' less.
                If rowId <= 0 Then
                    rowId = InsertCashCustomer(cn)
                End If

                ' The update touches only the lowest-ID Company row, and only when its
                ' DefaultCustomerID is null, 0, or points to no existing customer; a valid
                ' existing default is kept.
                If rowId > 0 AndAlso TableHasColumnSafe(cn, "Company", "DefaultCustomerID") Then
                    Using cmd As New SqlClient.SqlCommand(
                        "UPDATE dbo.Company SET DefaultCustomerID=@ID " &
                        "WHERE ID=(SELECT TOP 1 ID FROM dbo.Company ORDER BY ID) " &
                        "AND (ISNULL(DefaultCustomerID,0)=0 OR NOT EXISTS (SELECT 1 FROM dbo.Customer c WHERE c.ID=dbo.Company.DefaultCustomerID))", cn)
                        cmd.Parameters.AddWithValue("@ID", rowId)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            End Using
            ' Clearing the cache makes the next Get call reread the row, including one inserted
            ' just above.
            ResetCashCustomerCache()
            Return True
        Catch ex As Exception
            ' Any failure shows an error box and returns False. The steps are not wrapped in a
            ' transaction, so an inserted row stays even if the Company update fails.
            MessageBox.Show("تعذر تجهيز عميل النقدي." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Private Function InsertCashCustomer(cn As SqlClient.SqlConnection) As Integer
        Dim desired As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"CustomerID", NewCashCustomerCode},
            {"Name", "عميل كاش"},
            {"ContactNo", "-"},
            {"Remarks", "عميل افتراضي للمبيعات النقدية"},
            {"CustomerType", "Regular"},
            {"OpeningBalance", 0D},
            {"OpeningBalanceType", "مدين"},
            {"CustomerSubType", "فردى"},
            {"PaymentMethodCode", 1}
        }

        Dim cols As New List(Of String)()
        Dim vals As New List(Of Object)()
        Dim hasIdentityId As Boolean = False

        ' Reads the non-computed columns of dbo.Customer so the insert fits whatever schema is
        ' present.
        Using cmd As New SqlClient.SqlCommand(
            "SELECT c.name, t.name, c.is_nullable, c.is_identity, " &
            "CASE WHEN c.default_object_id<>0 THEN 1 ELSE 0 END " &
            "FROM sys.columns c JOIN sys.types t ON t.user_type_id=c.user_type_id " &
            "WHERE c.object_id=OBJECT_ID(N'dbo.Customer') AND c.is_computed=0", cn)
            Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                While rd.Read()
                    Dim name As String = rd.GetString(0)
                    Dim typeName As String = rd.GetString(1).ToLowerInvariant()
                    Dim isNullable As Boolean = rd.GetBoolean(2)
                    Dim isIdentity As Boolean = rd.GetBoolean(3)
                    Dim hasDefault As Boolean = CInt(rd.GetValue(4)) = 1

                    ' Identity columns are never inserted; hasIdentityId records whether ID is
                    ' one.
                    If isIdentity Then
                        If String.Equals(name, "ID", StringComparison.OrdinalIgnoreCase) Then hasIdentityId = True
                        Continue While
                    End If

                    ' A non-identity ID column is filled separately with @NewID.
                    If String.Equals(name, "ID", StringComparison.OrdinalIgnoreCase) Then Continue While

                    ' Listed columns get their desired value, matched ignoring case. Other NOT
                    ' NULL columns without a default get a type-based placeholder, and nullable or
                    ' defaulted columns are left out.
                    If desired.ContainsKey(name) Then
                        cols.Add(name)
                        vals.Add(desired(name))
                    ElseIf Not isNullable AndAlso Not hasDefault Then
                        cols.Add(name)
                        vals.Add(DefaultValueForType(typeName))
                    End If
                End While
            End Using
        End Using

        Dim sb As New Text.StringBuilder()
        ' A maximum ID of 41 gives 42, and an empty table gives 1. The variable is declared even
        ' when ID is an identity column and it goes unused.
        sb.Append("DECLARE @NewID INT = ISNULL((SELECT MAX(ID) FROM dbo.Customer),0)+1; ")
        sb.Append("INSERT INTO dbo.Customer (")
        If Not hasIdentityId Then sb.Append("ID, ")
        ' Each column name is bracketed, with any ] doubled.
        sb.Append(String.Join(", ", cols.ConvertAll(Of String)(Function(c) "[" & c.Replace("]", "]]") & "]")))
        sb.Append(") VALUES (")
        If Not hasIdentityId Then sb.Append("@NewID, ")
        Dim ph As New List(Of String)()
        For i As Integer = 0 To cols.Count - 1
            ph.Add("@p" & i.ToString())
        Next
        sb.Append(String.Join(", ", ph))
        sb.Append("); ")
        ' Either branch returns the new row's ID, which is converted to Integer through Val.
        sb.Append(If(hasIdentityId, "SELECT CAST(SCOPE_IDENTITY() AS INT);", "SELECT @NewID;"))

        Using cmd As New SqlClient.SqlCommand(sb.ToString(), cn)
            ' Parameter @pi carries vals(i), in the same order as cols and the placeholders.
            For i As Integer = 0 To vals.Count - 1
                cmd.Parameters.AddWithValue("@p" & i.ToString(), vals(i))
            Next
            Return CInt(Val(cmd.ExecuteScalar()))
        End Using
    End Function

    Private Function DefaultValueForType(typeName As String) As Object
        ' typeName arrives lower-cased. Unlisted types, including the character types, get "-".
        Select Case typeName
            Case "int", "bigint", "smallint", "tinyint", "decimal", "numeric", "money", "smallmoney", "float", "real"
                Return 0
            Case "bit"
                Return False
            Case "date", "datetime", "datetime2", "smalldatetime"
                Return DateTime.Now
            Case "uniqueidentifier"
                Return Guid.NewGuid()
            Case "varbinary", "binary", "image"
                Return New Byte() {}
            Case Else
                Return "-"
        End Select
    End Function

    Private Function TableHasColumnSafe(cn As SqlClient.SqlConnection, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlClient.SqlCommand("SELECT COL_LENGTH(@t, @c)", cn)
            cmd.Parameters.AddWithValue("@t", "dbo." & tableName)
            cmd.Parameters.AddWithValue("@c", columnName)
            ' COL_LENGTH returns NULL when the table or column does not exist, which comes back as
            ' DBNull.
            Return cmd.ExecuteScalar() IsNot DBNull.Value
        End Using
    End Function

End Module
