' Stores delivery areas in SQL Server and keeps them in step with customers and invoices.
' EnsureDeliveryAreaSchema creates or upgrades the tables on demand, and most database methods
' call it before their own query. Areas can be read as objects or as a lookup table, saved,
' deleted, or used to work out a customer's delivery charge. Customer.State holds an area name as
' text and Customer.DeliveryAreaID holds the link. The schema step, saving and deleting each keep
' these two matched. Each method opens its own connection, and no transaction spans the steps of
' any method.
Imports System.Data.SqlClient
Imports System.Globalization

Public Module DeliveryAreaHelper
    ''' <summary>
    ''' Fixed list that GetGovernorateNames hands out. SaveDeliveryArea does not check governorate
    ''' names against it.
    ''' </summary>
    Private ReadOnly EgyptGovernorates As String() = New String() {
        "القاهرة",
        "الجيزة",
        "الإسكندرية",
        "الدقهلية",
        "البحر الأحمر",
        "البحيرة",
        "الفيوم",
        "الغربية",
        "الإسماعيلية",
        "المنوفية",
        "المنيا",
        "القليوبية",
        "الوادي الجديد",
        "السويس",
        "اسوان",
        "اسيوط",
        "بني سويف",
        "بورسعيد",
        "دمياط",
        "الشرقية",
        "جنوب سيناء",
        "كفر الشيخ",
        "مطروح",
        "الأقصر",
        "قنا",
        "شمال سيناء",
        "سوهاج"
    }

    Public Sub EnsureDeliveryAreaSchema(connectionString As String)
        ' A blank connection string makes the whole sub do nothing, including the two customer
        ' sync passes that follow.
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub

        Using con As New SqlConnection(connectionString)
            con.Open()

            ' Every step is guarded by an existence check, so the batch can run before each query
            ' without failing on objects that already exist. The unique index covers the name and
            ' governorate together, so one area name can exist in several governorates. For that
            ' reason, name lookups pick the lowest AreaID and the backfill needs exactly one
            ' match.
            Dim ddl As String =
"IF OBJECT_ID('dbo.DeliveryArea', 'U') IS NULL
BEGIN
    CREATE TABLE dbo.DeliveryArea
    (
        AreaID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_DeliveryArea PRIMARY KEY,
        AreaName NVARCHAR(100) NOT NULL,
        GovernorateName NVARCHAR(100) NOT NULL CONSTRAINT DF_DeliveryArea_GovernorateName DEFAULT(N''),
        DeliveryCharge DECIMAL(18,4) NOT NULL CONSTRAINT DF_DeliveryArea_DeliveryCharge DEFAULT(0),
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_DeliveryArea_CreatedAt DEFAULT(GETDATE()),
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_DeliveryArea_UpdatedAt DEFAULT(GETDATE())
    );
END;

IF NOT EXISTS
(
    SELECT 1
    FROM sys.indexes
    WHERE name = 'UX_DeliveryArea_AreaName_Governorate'
      AND object_id = OBJECT_ID(N'dbo.DeliveryArea')
)
BEGIN
    CREATE UNIQUE NONCLUSTERED INDEX UX_DeliveryArea_AreaName_Governorate
    ON dbo.DeliveryArea(AreaName, GovernorateName);
END;

IF OBJECT_ID('dbo.Customer', 'U') IS NOT NULL AND COL_LENGTH('dbo.Customer', 'DeliveryAreaID') IS NULL
BEGIN
    ALTER TABLE dbo.Customer ADD DeliveryAreaID INT NULL;
END;

IF OBJECT_ID('dbo.InvoiceInfo', 'U') IS NOT NULL AND COL_LENGTH('dbo.InvoiceInfo', 'DeliveryCharges') IS NULL
BEGIN
    ALTER TABLE dbo.InvoiceInfo ADD DeliveryCharges DECIMAL(18,4) NULL CONSTRAINT DF_InvoiceInfo_DeliveryCharges DEFAULT(0);
END;"

            ' The batch runs as one command. The Customer and InvoiceInfo columns are added only
            ' when those tables already exist.
            Using cmd As New SqlCommand(ddl, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Order matters: backfill first links unlinked customers whose State text names an area,
        ' then the sync overwrites State with the linked area's name.
        BackfillCustomerAreaLinks(connectionString)
        SyncCustomerStateFromAreas(connectionString)
    End Sub

    Public Function GetGovernorateNames() As List(Of String)
        ' Returns a new list each call, so callers can change it without touching the module's
        ' array.
        Return New List(Of String)(EgyptGovernorates)
    End Function

    Public Function GetDeliveryAreas(connectionString As String) As List(Of DeliveryAreaInfo)
        Dim rows As New List(Of DeliveryAreaInfo)()
        EnsureDeliveryAreaSchema(connectionString)

        Using con As New SqlConnection(connectionString)
            con.Open()

            ' Sorting by governorate, then area name, then AreaID gives a stable grouped order for
            ' lists and combo boxes.
            Using cmd As New SqlCommand(
                "SELECT AreaID,
        RTRIM(ISNULL(AreaName, N'')) AS AreaName,
        RTRIM(ISNULL(GovernorateName, N'')) AS GovernorateName,
        ISNULL(DeliveryCharge, 0) AS DeliveryCharge
 FROM dbo.DeliveryArea
 ORDER BY RTRIM(ISNULL(GovernorateName, N'')), RTRIM(ISNULL(AreaName, N'')), AreaID", con)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim area As New DeliveryAreaInfo()
                        ' Val reads the boxed value's text form before CInt narrows it to an
                        ' integer.
                        area.AreaID = CInt(Val(reader("AreaID")))
                        area.AreaName = Convert.ToString(reader("AreaName")).Trim()
                        area.GovernorateName = Convert.ToString(reader("GovernorateName")).Trim()
                        area.DeliveryCharge = ParseDeliveryAreaDecimal(reader("DeliveryCharge"))
                        rows.Add(area)
                    End While
                End Using
            End Using
        End Using

        Return rows
    End Function

    ''' <summary>
    ''' With includeBlankRow, the first row has AreaID 0, which the other methods treat as "no
    ''' area". For example, GetDeliveryAreaById returns Nothing for it.
    ''' </summary>
    Public Function BuildDeliveryAreaLookupTable(connectionString As String, Optional includeBlankRow As Boolean = True) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("AreaID", GetType(Integer))
        dt.Columns.Add("AreaName", GetType(String))
        dt.Columns.Add("GovernorateName", GetType(String))
        dt.Columns.Add("DeliveryCharge", GetType(Decimal))
        dt.Columns.Add("DisplayText", GetType(String))

        If includeBlankRow Then
            dt.Rows.Add(0, "", "", 0D, "")
        End If

        For Each area As DeliveryAreaInfo In GetDeliveryAreas(connectionString)
            ' Area "X" in governorate "Y" shows as "X - Y". A blank governorate shows only the
            ' area name.
            Dim displayText As String = area.AreaName
            If area.GovernorateName <> "" Then
                displayText &= " - " & area.GovernorateName
            End If
            dt.Rows.Add(area.AreaID, area.AreaName, area.GovernorateName, area.DeliveryCharge, displayText)
        Next

        Return dt
    End Function

    Public Function GetDeliveryAreaById(connectionString As String, areaId As Integer) As DeliveryAreaInfo
        ' A non-positive ID returns Nothing without touching the database, so the blank lookup row
        ' resolves to no area.
        If areaId <= 0 Then Return Nothing

        EnsureDeliveryAreaSchema(connectionString)

        Using con As New SqlConnection(connectionString)
            con.Open()

            Using cmd As New SqlCommand(
                "SELECT TOP 1 AreaID,
        RTRIM(ISNULL(AreaName, N'')) AS AreaName,
        RTRIM(ISNULL(GovernorateName, N'')) AS GovernorateName,
        ISNULL(DeliveryCharge, 0) AS DeliveryCharge
 FROM dbo.DeliveryArea
 WHERE AreaID=@AreaID", con)
                cmd.Parameters.AddWithValue("@AreaID", areaId)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Dim area As New DeliveryAreaInfo()
                        area.AreaID = CInt(Val(reader("AreaID")))
                        area.AreaName = Convert.ToString(reader("AreaName")).Trim()
                        area.GovernorateName = Convert.ToString(reader("GovernorateName")).Trim()
                        area.DeliveryCharge = ParseDeliveryAreaDecimal(reader("DeliveryCharge"))
                        Return area
                    End If
                End Using
            End Using
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for a blank name or when no area matches. Otherwise it returns the lowest
    ''' AreaID among areas whose trimmed name matches, whatever their governorate.
    ''' </summary>
    Public Function ResolveDeliveryAreaIdByName(connectionString As String, areaName As String) As Integer?
        areaName = If(areaName, "").Trim()
        If areaName = "" Then Return Nothing

        EnsureDeliveryAreaSchema(connectionString)

        Using con As New SqlConnection(connectionString)
            con.Open()

            Using cmd As New SqlCommand(
                "SELECT TOP 1 AreaID
 FROM dbo.DeliveryArea
 WHERE LTRIM(RTRIM(ISNULL(AreaName, N''))) = LTRIM(RTRIM(@AreaName))
 ORDER BY AreaID", con)
                cmd.Parameters.AddWithValue("@AreaName", areaName)

                Dim value = cmd.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then
                    Return Nothing
                End If

                Return CInt(Val(value))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' An AreaID above zero updates that row. Otherwise a new row is inserted and its identity is
    ''' written back into the passed object. The object is also changed in place: names are trimmed
    ''' and the charge is rounded.
    ''' </summary>
    Public Function SaveDeliveryArea(connectionString As String, area As DeliveryAreaInfo) As Integer
        If area Is Nothing Then Throw New ArgumentNullException(NameOf(area))

        EnsureDeliveryAreaSchema(connectionString)

        area.AreaName = If(area.AreaName, "").Trim()
        area.GovernorateName = If(area.GovernorateName, "").Trim()

        ' Both names are required after trimming. A name and governorate pair that already exists
        ' fails on the unique index with a SqlException from the command.
        If area.AreaName = "" Then Throw New InvalidOperationException("اسم المنطقة مطلوب.")
        If area.GovernorateName = "" Then Throw New InvalidOperationException("اسم المحافظة مطلوب.")

        ' Rounds to the column's four decimal places and clamps negatives to zero. For example,
        ' 12.34565 becomes 12.3457 and -5 becomes 0.
        area.DeliveryCharge = Math.Max(0D, Math.Round(area.DeliveryCharge, 4, MidpointRounding.AwayFromZero))

        Using con As New SqlConnection(connectionString)
            con.Open()

            ' An ID with no matching row updates nothing and is still returned unchanged.
            If area.AreaID > 0 Then
                Using cmd As New SqlCommand(
                    "UPDATE dbo.DeliveryArea
 SET AreaName=@AreaName,
     GovernorateName=@GovernorateName,
     DeliveryCharge=@DeliveryCharge,
     UpdatedAt=GETDATE()
 WHERE AreaID=@AreaID", con)
                    cmd.Parameters.AddWithValue("@AreaID", area.AreaID)
                    cmd.Parameters.AddWithValue("@AreaName", area.AreaName)
                    cmd.Parameters.AddWithValue("@GovernorateName", area.GovernorateName)
                    cmd.Parameters.AddWithValue("@DeliveryCharge", area.DeliveryCharge)
                    cmd.ExecuteNonQuery()
                End Using
            Else
                Using cmd As New SqlCommand(
                    "INSERT INTO dbo.DeliveryArea(AreaName, GovernorateName, DeliveryCharge, CreatedAt, UpdatedAt)
 VALUES(@AreaName, @GovernorateName, @DeliveryCharge, GETDATE(), GETDATE());
 SELECT CAST(SCOPE_IDENTITY() AS INT);", con)
                    cmd.Parameters.AddWithValue("@AreaName", area.AreaName)
                    cmd.Parameters.AddWithValue("@GovernorateName", area.GovernorateName)
                    cmd.Parameters.AddWithValue("@DeliveryCharge", area.DeliveryCharge)
                    area.AreaID = CInt(Val(cmd.ExecuteScalar()))
                End Using
            End If
        End Using

        ' Resyncs customers so a renamed area's new name reaches linked customers' State, and
        ' customers whose State now names exactly one area get linked.
        BackfillCustomerAreaLinks(connectionString)
        SyncCustomerStateFromAreas(connectionString)
        Return area.AreaID
    End Function

    ''' <summary>
    ''' Steps run in order: read the area name, copy it into blank State fields of linked customers,
    ''' unlink those customers, then delete the area. Without the copy, those customers would lose
    ''' their area entirely. The steps share a connection but not a transaction.
    ''' </summary>
    Public Sub DeleteDeliveryArea(connectionString As String, areaId As Integer)
        If areaId <= 0 Then Exit Sub

        EnsureDeliveryAreaSchema(connectionString)

        Using con As New SqlConnection(connectionString)
            con.Open()

            Dim areaName As String = ""
            Using selectCmd As New SqlCommand(
                "SELECT TOP 1 RTRIM(ISNULL(AreaName, N'')) FROM dbo.DeliveryArea WHERE AreaID=@AreaID", con)
                selectCmd.Parameters.AddWithValue("@AreaID", areaId)
                ' With no matching row, ExecuteScalar returns Nothing, Convert.ToString turns that
                ' into an empty string, and the State fallback is skipped.
                areaName = Convert.ToString(selectCmd.ExecuteScalar()).Trim()
            End Using

            If areaName <> "" Then
                Using stateFallbackCmd As New SqlCommand(
                    "UPDATE dbo.Customer
 SET State=@AreaName
 WHERE ISNULL(DeliveryAreaID, 0)=@AreaID
   AND LTRIM(RTRIM(ISNULL(State, N'')))=''", con)
                    stateFallbackCmd.Parameters.AddWithValue("@AreaName", areaName)
                    stateFallbackCmd.Parameters.AddWithValue("@AreaID", areaId)
                    stateFallbackCmd.ExecuteNonQuery()
                End Using
            End If

            Using updateCustomerCmd As New SqlCommand(
                "UPDATE dbo.Customer
 SET DeliveryAreaID=NULL
 WHERE ISNULL(DeliveryAreaID, 0)=@AreaID", con)
                updateCustomerCmd.Parameters.AddWithValue("@AreaID", areaId)
                updateCustomerCmd.ExecuteNonQuery()
            End Using

            Using deleteCmd As New SqlCommand(
                "DELETE FROM dbo.DeliveryArea WHERE AreaID=@AreaID", con)
                deleteCmd.Parameters.AddWithValue("@AreaID", areaId)
                deleteCmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The default is rounded and clamped first, so every return path yields a non-negative
    ''' four-place value. For example, with default 15.5, a customer linked to an area charging 20
    ''' gets 20, while an unlinked customer gets 15.5.
    ''' </summary>
    Public Function ResolveConfiguredCustomerDeliveryCharge(connectionString As String, customerId As Integer, useAreaCharge As Boolean, defaultCharge As Decimal) As Decimal
        defaultCharge = Math.Max(0D, Math.Round(defaultCharge, 4, MidpointRounding.AwayFromZero))

        ' Area pricing off or a non-positive customer ID skips the database and uses the default.
        If Not useAreaCharge OrElse customerId <= 0 Then
            Return defaultCharge
        End If

        EnsureDeliveryAreaSchema(connectionString)

        Using con As New SqlConnection(connectionString)
            con.Open()

            ' The LEFT JOIN keeps customers with no area or a missing area row, and ISNULL then
            ' substitutes the default. An unknown customer returns no row and falls to the Nothing
            ' check below.
            Using cmd As New SqlCommand(
                "SELECT TOP 1 ISNULL(da.DeliveryCharge, @DefaultCharge)
 FROM dbo.Customer c
 LEFT OUTER JOIN dbo.DeliveryArea da
   ON da.AreaID = c.DeliveryAreaID
 WHERE c.ID=@CustomerID", con)
                cmd.Parameters.AddWithValue("@CustomerID", customerId)
                cmd.Parameters.AddWithValue("@DefaultCharge", defaultCharge)

                Dim value = cmd.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then
                    Return defaultCharge
                End If

                ' Clamps to zero in case a stored charge is negative.
                Return Math.Max(0D, ParseDeliveryAreaDecimal(value))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Links only customers with no area whose trimmed State matches exactly one area name across
    ''' all governorates. If State "X" names areas in two governorates, the count is 2 and the
    ''' customer stays unlinked.
    ''' </summary>
    Public Sub BackfillCustomerAreaLinks(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub

        Using con As New SqlConnection(connectionString)
            con.Open()

            Dim sql As String =
"IF OBJECT_ID('dbo.Customer', 'U') IS NOT NULL
   AND OBJECT_ID('dbo.DeliveryArea', 'U') IS NOT NULL
   AND COL_LENGTH('dbo.Customer', 'DeliveryAreaID') IS NOT NULL
BEGIN
    UPDATE c
    SET DeliveryAreaID = da.AreaID
    FROM dbo.Customer c
    INNER JOIN dbo.DeliveryArea da
        ON LTRIM(RTRIM(ISNULL(c.State, N''))) = LTRIM(RTRIM(ISNULL(da.AreaName, N'')))
    WHERE ISNULL(c.DeliveryAreaID, 0) = 0
      AND (SELECT COUNT(*) FROM dbo.DeliveryArea d2 WHERE LTRIM(RTRIM(ISNULL(d2.AreaName, N''))) = LTRIM(RTRIM(ISNULL(c.State, N'')))) = 1
      AND LTRIM(RTRIM(ISNULL(c.State, N''))) <> N'';
END;"

            Using cmd As New SqlCommand(sql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Overwrites State with the linked area's name whenever the two differ after trimming. Areas
    ''' with blank names are never copied, and unlinked customers are left alone.
    ''' </summary>
    Public Sub SyncCustomerStateFromAreas(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub

        Using con As New SqlConnection(connectionString)
            con.Open()

            Dim sql As String =
"IF OBJECT_ID('dbo.Customer', 'U') IS NOT NULL
   AND OBJECT_ID('dbo.DeliveryArea', 'U') IS NOT NULL
   AND COL_LENGTH('dbo.Customer', 'DeliveryAreaID') IS NOT NULL
BEGIN
    UPDATE c
    SET State = da.AreaName
    FROM dbo.Customer c
    INNER JOIN dbo.DeliveryArea da
        ON da.AreaID = c.DeliveryAreaID
    WHERE LTRIM(RTRIM(ISNULL(da.AreaName, N''))) <> N''
      AND LTRIM(RTRIM(ISNULL(c.State, N''))) <> LTRIM(RTRIM(ISNULL(da.AreaName, N'')));
END;"

            Using cmd As New SqlCommand(sql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Null, DBNull and blank input give 0. Otherwise the text is tried in the current culture,
    ''' then the invariant culture, and last through Val.
    ''' </summary>
    Private Function ParseDeliveryAreaDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D

        Dim raw As String = Convert.ToString(value).Trim()
        If raw = "" Then Return 0D

        Dim parsed As Decimal
        ' NumberStyles.Any also accepts currency symbols, group separators and parentheses for
        ' negatives. Convert.ToString of a Decimal uses the current culture, so text such as
        ' "12,5" from a comma-decimal culture parses on this first try.
        If Decimal.TryParse(raw, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then
            Return parsed
        End If

        If Decimal.TryParse(raw, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then
            Return parsed
        End If

        ' Val reads leading numeric characters and stops at the first one it cannot use, giving 0
        ' when there are none.
        Return CDec(Val(raw))
    End Function

End Module
