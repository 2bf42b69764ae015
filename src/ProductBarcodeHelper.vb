' Keeps each product's list of barcodes in dbo.ProductBarcode next to the single barcode on the
' product card. The upgrade creates and seeds the table, and the SQL builders let other queries
' match a product by any listed code. The add, delete and save helpers keep the card barcode and
' the list in step. A unique index makes each listed code belong to one product, and
' GetBarcodeOwnerName also checks other cards before AddProductBarcode writes.
Imports System.Data.SqlClient

'========================================================================
' قائمة باركودات الصنف (جدول dbo.ProductBarcode).
'
' Product.Barcode يبقى الباركود الرئيسي؛ والقائمة كلها في الجدول ده.
' البحث بالكود، والمنع من تكرار الكود، والمسح بيعدّوا الاتنين معاً.
'========================================================================
Public Module ProductBarcodeHelper

    ''' <summary>
    ''' Can be rerun: the table and indexes are created only when missing, and the seed INSERT skips
    ''' codes already listed. The nvarchar(60) width matches the limit AddProductBarcode checks, and
    ''' errors surface as exceptions because the function itself returns True.
    ''' </summary>
    Public Function UpgradeProductBarcodes41(ByVal connectionString As String) As Boolean
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Seed example: if code 123 is on PID 7 with no stock movements and on PID 9 with
            ' movements, PID 9 gets Pick 1 and is the only row inserted. An employee ID missing
            ' from dbo.Employee is stored as NULL.
            Using cmd As New SqlCommand("
IF OBJECT_ID('dbo.ProductBarcode','U') IS NULL
BEGIN
    CREATE TABLE dbo.ProductBarcode(
        ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_ProductBarcode PRIMARY KEY,
        ProductID int NOT NULL,
        Barcode nvarchar(60) NOT NULL,
        CreatedAt datetime NOT NULL CONSTRAINT DF_ProductBarcode_CreatedAt DEFAULT(GETDATE()),
        ByEmployeeID int NULL CONSTRAINT DF_ProductBarcode_ByEmployeeID DEFAULT(" & UserTrackingHelper.ByEmployeeDefaultSql & "));
    CREATE UNIQUE INDEX UX_ProductBarcode_Barcode ON dbo.ProductBarcode(Barcode);
    CREATE INDEX IX_ProductBarcode_Product ON dbo.ProductBarcode(ProductID);
END;
-- Seed from the cards. A barcode found on several cards goes to the item that has movements (then the oldest);
-- the others keep it on their card only, and nothing new can be added to two items.
INSERT dbo.ProductBarcode(ProductID, Barcode, CreatedAt, ByEmployeeID)
SELECT x.PID, x.Barcode, x.CreatedAt, x.EmployeeId
FROM (
    SELECT p.PID, LTRIM(RTRIM(p.Barcode)) AS Barcode, ISNULL(p.CreatedAt, GETDATE()) AS CreatedAt,
           CASE WHEN EXISTS(SELECT 1 FROM dbo.Employee e WHERE e.EmployeeID = p.EmployeeId) THEN p.EmployeeId END AS EmployeeId,
           ROW_NUMBER() OVER(PARTITION BY LTRIM(RTRIM(p.Barcode))
                             ORDER BY CASE WHEN EXISTS(SELECT 1 FROM dbo.StockMovement m WHERE m.ProductID = p.PID) THEN 0 ELSE 1 END, p.PID) AS Pick
    FROM dbo.Product p
    WHERE LTRIM(RTRIM(ISNULL(p.Barcode, ''))) <> '' AND ISNULL(p.IsDeleted, 0) = 0
) x
WHERE x.Pick = 1
  AND NOT EXISTS(SELECT 1 FROM dbo.ProductBarcode b WHERE b.Barcode = x.Barcode);", connection)
                ' The seed scans every product with a per-row EXISTS on StockMovement, so it gets
                ' a longer timeout.
                cmd.CommandTimeout = 300
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' شرط يربط الصنف بأي باركود من قائمته في جدول الباركودات.
    ''' valueExpression تعبير SQL للقيمة المطلوب مقارنتها.
    ''' </summary>
    Public Function ProductBarcodeEqualsSql(ByVal aliasName As String, ByVal valueExpression As String) As String
        ' The value is trimmed in SQL to match the stored codes, which are trimmed. Both arguments
        ' are pasted in as SQL text, e.g. ("p", "@code") compares pbx.ProductID with p.PID and
        ' pbx.Barcode with LTRIM(RTRIM(@code)).
        Return "EXISTS(SELECT 1 FROM dbo.ProductBarcode pbx " &
               "WHERE pbx.ProductID = " & aliasName & ".PID AND pbx.Barcode = LTRIM(RTRIM(" & valueExpression & ")))"
    End Function

    ''' <summary>
    ''' زي ProductBarcodeEqualsSql بس بالـ LIKE (للبحث بجزء من الكود).
    ''' </summary>
    Public Function ProductBarcodeLikeSql(ByVal aliasName As String, ByVal patternExpression As String) As String
        ' The pattern is not trimmed and must carry its own wildcards. Only listed codes are
        ' searched, not the card column.
        Return "EXISTS(SELECT 1 FROM dbo.ProductBarcode pbx " &
               "WHERE pbx.ProductID = " & aliasName & ".PID AND pbx.Barcode LIKE " & patternExpression & ")"
    End Function

    Public Function NormalizeProductBarcode(ByVal value As String) As String
        ' Nothing becomes "", so callers test for an empty string instead of null.
        Return (If(value, "")).Trim()
    End Function

    ''' <summary>
    ''' لو الباركود ده متسجل على صنف تاني، بنرجع اسم الصنف ده (عشان نوقف الإضافة/التعديل ونقوله).
    ''' </summary>
    Public Function GetBarcodeOwnerName(ByVal connectionString As String, ByVal barcode As String, ByVal excludeProductId As Integer) As String
        ' "" means the code is free, including when ExecuteScalar finds no row. Deleted products
        ' and the excluded product are skipped, and the card column is checked too, since a
        ' seed-dropped duplicate may exist only on a card.
        Dim bc As String = NormalizeProductBarcode(barcode)
        If bc = "" Then Return ""
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using cmd As New SqlCommand("
SELECT TOP 1 RTRIM(p.ProductCode) + N' - ' + RTRIM(p.ProductName)
FROM dbo.Product p
WHERE p.PID <> @pid AND ISNULL(p.IsDeleted, 0) = 0
  AND (LTRIM(RTRIM(ISNULL(p.Barcode, ''))) = @bc OR EXISTS(SELECT 1 FROM dbo.ProductBarcode b WHERE b.ProductID = p.PID AND b.Barcode = @bc))", connection)
                cmd.Parameters.AddWithValue("@pid", excludeProductId)
                cmd.Parameters.AddWithValue("@bc", bc)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' كل باركودات الصنف. IsMain بيبقى 1 للباركود الرئيسي عشان
    ''' نوسمه «(رئيسي)» في الشاشة.
    ''' </summary>
    Public Function LoadProductBarcodes(ByVal connectionString As String, ByVal productId As Integer) As DataTable
        ' Rows come in ID order, the same order DeleteProductBarcode uses to pick the next main
        ' code.
        Dim table As New DataTable()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using cmd As New SqlCommand("
SELECT b.ID, b.Barcode, b.CreatedAt, ISNULL(NULLIF(LTRIM(RTRIM(e.FullName)), N''), N'') AS EmployeeName,
       CAST(CASE WHEN LTRIM(RTRIM(ISNULL(p.Barcode, ''))) = b.Barcode THEN 1 ELSE 0 END AS bit) AS IsMain
FROM dbo.ProductBarcode b
JOIN dbo.Product p ON p.PID = b.ProductID
LEFT JOIN dbo.Employee e ON e.EmployeeID = b.ByEmployeeID
WHERE b.ProductID = @pid
ORDER BY b.ID", connection)
                cmd.Parameters.AddWithValue("@pid", productId)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                End Using
            End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' يضيف باركود للصنف. لو باركود الكارت فاضي: بيخلي ده هو الرئيسي.
    ''' </summary>
    Public Function AddProductBarcode(ByVal connectionString As String, ByVal productId As Integer, ByVal barcode As String) As String
        ' Returns a user message, or "" on success.
        Dim bc As String = NormalizeProductBarcode(barcode)
        If productId <= 0 Then Return "احفظ الصنف الأول."
        If bc = "" Then Return "اكتب الكود."
        If bc.Length > 60 Then Return "الكود أطول من 60 حرف."
        Dim owner As String = GetBarcodeOwnerName(connectionString, bc, productId)
        If owner <> "" Then Return "الكود ده متسجل على صنف تاني:" & vbCrLf & owner

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Serializable with UPDLOCK and HOLDLOCK keeps this code's range locked until commit,
            ' so two concurrent adds cannot both pass the check.
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand("SELECT ProductID FROM dbo.ProductBarcode WITH(UPDLOCK,HOLDLOCK) WHERE Barcode=@bc", connection, transaction)
                    cmd.Parameters.AddWithValue("@bc", bc)
                    Dim other As Object = cmd.ExecuteScalar()
                    If other IsNot Nothing Then
                        transaction.Rollback()
                        Return If(CInt(other) = productId, "الكود ده موجود على الصنف بالفعل.", "الكود ده متسجل على صنف تاني.")
                    End If
                    ' @bc stays bound on the reused command. The UPDATE fills the card only when
                    ' blank: adding " 123 " to product 5 with an empty card stores 123 in both
                    ' places.
                    cmd.Parameters.AddWithValue("@pid", productId)
                    cmd.CommandText = "INSERT dbo.ProductBarcode(ProductID, Barcode) VALUES(@pid, @bc);
UPDATE dbo.Product SET Barcode = @bc WHERE PID = @pid AND LTRIM(RTRIM(ISNULL(Barcode, ''))) = '';"
                    cmd.ExecuteNonQuery()
                End Using
                transaction.Commit()
            End Using
        End Using
        Return ""
    End Function

    Public Sub DeleteProductBarcode(ByVal connectionString As String, ByVal productId As Integer, ByVal barcodeId As Integer)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Reading the code only for @pid makes a mismatched product and barcode ID do nothing.
            ' If the deleted code was the card barcode, the lowest remaining ID takes its place,
            ' or '' if none: with ID 3 "A" as main and ID 8 "B", deleting 3 sets the card to "B".
            Using transaction As SqlTransaction = connection.BeginTransaction()
                Using cmd As New SqlCommand("
DECLARE @bc nvarchar(60) = (SELECT Barcode FROM dbo.ProductBarcode WHERE ID = @id AND ProductID = @pid);
IF @bc IS NOT NULL
BEGIN
    DELETE dbo.ProductBarcode WHERE ID = @id;
    UPDATE dbo.Product
       SET Barcode = ISNULL((SELECT TOP 1 b.Barcode FROM dbo.ProductBarcode b WHERE b.ProductID = @pid ORDER BY b.ID), '')
     WHERE PID = @pid AND LTRIM(RTRIM(ISNULL(Barcode, ''))) = @bc;
END", connection, transaction)
                    cmd.Parameters.AddWithValue("@id", barcodeId)
                    cmd.Parameters.AddWithValue("@pid", productId)
                    cmd.ExecuteNonQuery()
                End Using
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' لما بنحفظ الصنف ممكن الباركود الرئيسي اتغير في الكارت: لو الباركود الجديد
    ''' مش موجود في القائمة نضيفه. وده جوه معاملة الحفظ.
    ''' </summary>
    Public Sub EnsureCardBarcodeInList(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal productId As Integer, ByVal cardBarcode As String)
        ' Runs inside the caller's transaction and never commits. A code held by another product
        ' throws so the caller's save can roll back. The previous main code stays in the list.
        Dim bc As String = NormalizeProductBarcode(cardBarcode)
        If productId <= 0 OrElse bc = "" Then Return
        Using cmd As New SqlCommand("SELECT ProductID FROM dbo.ProductBarcode WITH(UPDLOCK,HOLDLOCK) WHERE Barcode=@bc", connection, transaction)
            cmd.Parameters.AddWithValue("@bc", bc)
            Dim other As Object = cmd.ExecuteScalar()
            If other IsNot Nothing Then
                If CInt(other) <> productId Then Throw New InvalidOperationException("الباركود «" & bc & "» متسجل على صنف تاني.")
                Return
            End If
            cmd.Parameters.AddWithValue("@pid", productId)
            cmd.CommandText = "INSERT dbo.ProductBarcode(ProductID, Barcode) VALUES(@pid, @bc)"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Module
