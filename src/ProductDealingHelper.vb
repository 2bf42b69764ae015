Imports System.Data.SqlClient

''' <summary>
''' النسخة 4.0 — قفل الصنف اللي اتعامل معاه:
''' لو الصنف اتبيع أو اتشترى أو اتسويت ليه أو عليه مرة، ميتمسحش حذف نهائي (DELETE) لأن ده بيكسر
''' التقارير وحركة المخزن والفواتير القديمة — نخفيه فقط بعلامة (IsDeleted).
''' </summary>
Public Module ProductDealingHelper

    ''' <summary>
    ''' جداول فيها العمود ProductID لكن مفيهاش أي حركة حقيقية للصنف (سجلات نظام، وحدات، باركودات، إلخ) — بنتجاوزها
    ''' عشان منشغلش المستخدم برسالة عن حركات مش حقيقية.
    ''' </summary>
    Private ReadOnly IgnoredReferenceTables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "Product", "Product_Join", "Temp_Stock", "ProductPriceChangeLog", "AppPriceChangeLog",
        "MasterChangeLog", "SalesItemAuditLog", "BranchProductBalance",
        "ProductUnit", "ProductUnits", "ProductBarcode"
    }

    ''' <summary>
    ''' أسماء عربي للجداول اللي ظاهرة للمستخدم. لو الجدول مش موجود هنا بنعرض اسمه التقني كما هو.
    ''' </summary>
    Private ReadOnly ReferenceNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"StockMovement", "حركات مخزن"},
        {"Invoice_Product", "فواتير بيع"},
        {"Stock_Product", "فواتير شراء"},
        {"Invoice1_Product", "فواتير شراء قديمة"},
        {"Quotation_Join", "عروض أسعار"},
        {"SaleWithoutStock", "بيع بدون رصيد"},
        {"SalesReturn_Join", "مرتجعات بيع"},
        {"PurchaseReturn_Join", "مرتجعات شراء"},
        {"StockAdjustmentDetails", "تسويات جرد"},
        {"CustomerRequest", "طلبات عملاء"},
        {"ShortageNotebook", "كشكول النواقص"},
        {"CodnaPromotionProduct", "عروض وخصومات"},
        {"WhatsAppOrderLine", "أوردرات واتساب"},
        {"PurchaseInvoiceAdjustmentDetail", "تعديلات فواتير شراء"}
    }

    ''' <summary>
    ''' الأصناف اللي متعاملش بيها قط لونها رمادي.
    ''' </summary>
    Public ReadOnly LookupNeverDealtColor As Color = Color.Gray

    ''' <summary>
    ''' نسخة 4.0 — يضمن وجود أعمدة إيقاف وحذف الصنف في جدول الأصناف.
    ''' </summary>
    Public Function UpgradeProductDealing40(ByVal connectionString As String) As Boolean
        ' Every column is added only when COL_LENGTH reports it missing, so running this on an
        ' already upgraded database changes nothing. The columns are nullable, and the readers
        ' below wrap them in ISNULL(...,0), so existing rows count as neither stopped nor
        ' deleted.
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.Product','IsStopped') IS NULL ALTER TABLE dbo.Product ADD IsStopped bit NULL;
IF COL_LENGTH('dbo.Product','StoppedAt') IS NULL ALTER TABLE dbo.Product ADD StoppedAt datetime NULL;
IF COL_LENGTH('dbo.Product','StoppedByEmployeeID') IS NULL ALTER TABLE dbo.Product ADD StoppedByEmployeeID int NULL;
IF COL_LENGTH('dbo.Product','IsDeleted') IS NULL ALTER TABLE dbo.Product ADD IsDeleted bit NULL;
IF COL_LENGTH('dbo.Product','DeletedAt') IS NULL ALTER TABLE dbo.Product ADD DeletedAt datetime NULL;
IF COL_LENGTH('dbo.Product','DeletedByEmployeeID') IS NULL ALTER TABLE dbo.Product ADD DeletedByEmployeeID int NULL;", connection)
                ' Allows 120 seconds instead of the 30-second default for the schema changes
                ' on the Product table.
                cmd.CommandTimeout = 120
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Always True when reached; a failure surfaces as an exception, never as False.
        Return True
    End Function

    ''' <summary>
    ''' شرط SQL لاختيار الصنف «الصالح للتعامل (أي بيع أو شراء)» في شاشات البحث/الاختيار:
    ''' يشترط عدم الحذف وعدم وجود علامة «إيقاف التعامل».
    ''' aliasName = اسم الجدول (مثلاً "p") — ممكن يكون فاضي.
    ''' </summary>
    Public Function ProductUsableSql(ByVal aliasName As String) As String
        ' A blank or whitespace alias gives bare column names; "p" gives
        ' "(ISNULL(p.IsDeleted,0)=0 AND ISNULL(p.IsStopped,0)=0)". The outer parentheses keep
        ' the pair together when the caller combines it with OR.
        Dim pre As String = If(String.IsNullOrWhiteSpace(aliasName), "", aliasName & ".")
        Return "(ISNULL(" & pre & "IsDeleted,0)=0 AND ISNULL(" & pre & "IsStopped,0)=0)"
    End Function

    ''' <summary>
    ''' فلتر العرض بس (مش التعامل): الصنف المحذوف (IsDeleted=1) بيختفي من شاشات العرض،
    ''' أما الموقوف بس (IsStopped=1) فبيفضل ظاهر.
    ''' </summary>
    Public Function ProductVisibleSql(ByVal aliasName As String) As String
        Dim pre As String = If(String.IsNullOrWhiteSpace(aliasName), "", aliasName & ".")
        ' Unlike ProductUsableSql this ignores IsStopped, so stopped products still pass this
        ' filter.
        Return "ISNULL(" & pre & "IsDeleted,0)=0"
    End Function

    ''' <summary>
    ''' بيجيب سبب الصنف لو هو موقوف التعامل منه أو محذوف.
    ''' لو الصنف مش موجود أو هو صالح للتعامل بيرجع فاضي.
    ''' </summary>
    Public Function GetProductBlockReason(ByVal connectionString As String, ByVal productId As Integer) As String
        ' Non-positive ids and a blank connection string return "" without touching the
        ' database or the cache.
        If productId <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return ""
        ' The cache key holds both the connection string and the id, so different databases
        ' and products get separate entries.
        Return StockMovementHelper.ScopeCached(Of String)("BlockReason|" & connectionString & "|" & productId.ToString(),
            Function() GetProductBlockReasonFromDb(connectionString, productId))
    End Function

    Private Function GetProductBlockReasonFromDb(ByVal connectionString As String, ByVal productId As Integer) As String
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Dim productName As String = ""
                Dim stopped As Boolean = False
                Dim deleted As Boolean = False
                Using cmd As New SqlCommand("SELECT RTRIM(ProductName), ISNULL(IsStopped,0), ISNULL(IsDeleted,0) FROM dbo.Product WHERE PID=@id", connection)
                    cmd.Parameters.AddWithValue("@id", productId)
                    Using rd As SqlDataReader = cmd.ExecuteReader()
                        ' A product that does not exist returns "", the same as a usable one.
                        If Not rd.Read Then
                            Return ""
                        End If
                        productName = Convert.ToString(rd(0))
                        deleted = Convert.ToBoolean(rd(2))
                        stopped = Convert.ToBoolean(rd(1))
                    End Using
                End Using
                ' Deleted is checked first, so a product that is both deleted and stopped
                ' reports only as deleted.
                If deleted Then
                    Return "الصنف «" & productName & "» محذوف."
                ElseIf stopped Then
                    Return "الصنف «" & productName & "» موقوف التعامل معاه." & vbCrLf & "لو عايز تبيعه أو تشتريه، شيل علامة «إيقاف التعامل مع الصنف» من كارت الصنف."
                End If
            End Using
        Catch
            ' لو الاستعلام فشل بنرجع فاضي عشان منوقفش الشاشات
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' يرجع أسماء الجداول اللي فيها حركات للصنف ده مع العدد (اسم عربي: عدد).
    ''' بيفحص الجداول اللي فيها العمود ProductID ومش موجودة في قائمة التجاهل — وبيرجع اللي فيها حركات بس (العدد > 0).
    ''' بنستخدمها عشان نبين للمستخدم سبب المنع.
    ''' </summary>
    Public Function GetProductUsage(ByVal connectionString As String, ByVal productId As Integer) As List(Of String)
        ' Errors from the catalog or count queries are not caught here and reach the caller.
        ' An empty list means no row in any checked table references the product.
        Dim usages As New List(Of String)
        Using connection As New SqlConnection(connectionString)
            connection.Open()

            Dim candidateTables As New List(Of String)
            ' Only tables with a column named ProductID are found; a table that refers to
            ' products through another column name is not counted.
            Using cmd As New SqlCommand("SELECT t.name FROM sys.columns c JOIN sys.tables t ON t.object_id=c.object_id WHERE c.name=N'ProductID' AND t.is_ms_shipped=0 ORDER BY t.name", connection)
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    While rd.Read
                        candidateTables.Add(rd.GetString(0))
                    End While
                End Using
            End Using

            For Each tableName In candidateTables
                ' The ignore set compares names case-insensitively, like the display-name
                ' dictionary.
                If IgnoredReferenceTables.Contains(tableName) Then Continue For
                ' One COUNT query per remaining table, all on the same open connection, each
                ' allowed 60 seconds.
                Using countCmd As New SqlCommand("SELECT COUNT_BIG(*) FROM dbo.[" & tableName & "] WHERE ProductID=@id", connection)
                    countCmd.CommandTimeout = 60
                    countCmd.Parameters.AddWithValue("@id", productId)
                    Dim n As Long = Convert.ToInt64(countCmd.ExecuteScalar())
                    If n > 0 Then
                        Dim refName As String = Nothing
                        ' Tables missing from ReferenceNames are listed under their technical
                        ' name.
                        If Not ReferenceNames.TryGetValue(tableName, refName) Then refName = tableName
                        ' N0 uses the current culture's group separator, so 1234 rows in
                        ' Invoice_Product show as its mapped name followed by ": 1,234" under
                        ' an en-US culture.
                        usages.Add(refName & ": " & n.ToString("N0"))
                    End If
                End Using
            Next
        End Using
        Return usages
    End Function

    ''' <summary>
    ''' يخفي الصنف (soft-delete): علامة الحذف + شيل باركوداته من جدول الباركودات (عشان ميتحجزش)
    ''' ويشيله من الأصناف السريعة. مفيش DELETE للصف نفسه أبداً.
    ''' </summary>
    Public Function HideUnusedProduct(ByVal connectionString As String, ByVal productId As Integer, ByVal employeeId As Integer) As Boolean
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' The update matches only while the product is not yet deleted, so @@ROWCOUNT is 1
            ' only for the call that hides it. The barcode rows are removed just then, freeing
            ' those codes for other products, and a repeat call keeps the first DeletedAt and
            ' DeletedByEmployeeID. The OBJECT_ID check lets this run before the barcode table
            ' exists.
            Using cmd As New SqlCommand("UPDATE dbo.Product SET IsDeleted=1, DeletedAt=GETDATE(), DeletedByEmployeeID=@emp, IsQuickItem=0 WHERE PID=@id AND ISNULL(IsDeleted,0)=0;
IF @@ROWCOUNT > 0 AND OBJECT_ID('dbo.ProductBarcode','U') IS NOT NULL DELETE dbo.ProductBarcode WHERE ProductID=@id;
SELECT CAST(ISNULL((SELECT IsDeleted FROM dbo.Product WHERE PID=@id),0) AS int);", connection)
                cmd.Parameters.AddWithValue("@id", productId)
                ' A non-positive employee id is stored as NULL.
                cmd.Parameters.AddWithValue("@emp", If(employeeId > 0, CType(employeeId, Object), DBNull.Value))
                ' True whenever the product ends up deleted, including when it already was;
                ' False when no product has this PID.
                Return CInt(cmd.ExecuteScalar()) = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' بيحدد لون الصف في كل شاشات الاختيار (lookup) بتاع الأصناف:
    ''' رمادي لو متعاملش بيه قط (مافيش أي حركة)، أحمر لو مفيش رصيد (الكمية الحالية &lt;= 0).
    ''' صنف عنده حركة وله رصيد لونه أسود (الوضع العادي).
    ''' </summary>
    Public Function GetLookupRowForeColor(ByVal moveCount As Integer, ByVal currentQty As Decimal) As Color
        ' Order matters: a product with no movements shows gray even when its quantity is also
        ' zero or negative.
        If moveCount <= 0 Then Return LookupNeverDealtColor
        If currentQty <= 0D Then Return LookupNoStockColor
        Return Color.Black
    End Function

    ''' <summary>
    ''' لون الأحمر للأصناف اللي مفيش لها رصيد.
    ''' </summary>
    Public ReadOnly LookupNoStockColor As Color = Color.FromArgb(178, 34, 34)

    ''' <summary>
    ''' بيفتح شاشة الصنف في وضع التعديل.
    ''' </summary>
    Public Sub OpenProductCardForEdit(ByVal owner As IWin32Window, ByVal productId As Integer)
        If productId <= 0 Then
            MessageBox.Show("تعذر تحديد الصنف المطلوب", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Try
            ' When the main menu form is not open, the card keeps its own user labels.
            Dim main As frmMainMenu = TryCast(Application.OpenForms("frmMainMenu"), frmMainMenu)
            Using frm As New frmProduct
                If main IsNot Nothing Then
                    frm.lblUser.Text = main.lblUser.Text
                    frm.lblUserType.Text = main.lblUserType.Text
                End If
                ' The product is loaded before the dialog is shown; the Using block disposes
                ' the form once the modal dialog closes.
                frm.LoadProductForEdit(productId)
                frm.ShowDialog(owner)
            End Using
        Catch ex As Exception
            ' Any failure while loading or showing the card ends here as a message box;
            ' nothing is rethrown.
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' بيرجع إن الصنف موقوف أم لأ (IsStopped). لو حصل خطأ بيرجع False.
    ''' </summary>
    Public Function IsProductStopped(ByVal connectionString As String, ByVal productId As Integer) As Boolean
        If productId <= 0 Then Return False
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using cmd As New SqlCommand("SELECT ISNULL(IsStopped,0) FROM dbo.Product WHERE PID=@id", connection)
                    cmd.Parameters.AddWithValue("@id", productId)
                    Dim v As Object = cmd.ExecuteScalar()
                    ' ExecuteScalar gives Nothing when no row matches, so a missing product
                    ' counts as not stopped.
                    Return (v IsNot Nothing AndAlso Not IsDBNull(v)) AndAlso Convert.ToBoolean(v)
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' بيضبط علامة الإيقاف IsStopped مع سجل الإيقاف (StoppedAt/StoppedByEmployeeID)
    ''' جوه الاتصال والمعاملة اللي بتتبعت له.
    ''' </summary>
    Public Sub SaveProductStoppedFlag(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal productId As Integer, ByVal stopped As Boolean, ByVal employeeId As Integer)
        ' Runs on the caller's connection and transaction and never commits; a non-positive id
        ' does nothing.
        If productId <= 0 Then Exit Sub
        ' الصنف الموقوف بيتشال من الأصناف السريعة (IsQuickItem=0) عشان ميتعرضش في اختيار الصنف السريع.
        Using cmd As New SqlCommand("UPDATE dbo.Product SET
 StoppedAt=CASE WHEN ISNULL(IsStopped,0)<>@s THEN CASE WHEN @s=1 THEN GETDATE() ELSE NULL END ELSE StoppedAt END,
 StoppedByEmployeeID=CASE WHEN ISNULL(IsStopped,0)<>@s THEN CASE WHEN @s=1 THEN @emp ELSE NULL END ELSE StoppedByEmployeeID END,
 IsQuickItem=CASE WHEN @s=1 THEN 0 ELSE IsQuickItem END,
 IsStopped=@s
WHERE PID=@id", connection, transaction)
            ' SQL Server evaluates every SET expression against the row as it was before this
            ' UPDATE, so the CASE tests see the old IsStopped even though IsStopped=@s is
            ' listed last. StoppedAt and StoppedByEmployeeID therefore change only on a real
            ' transition: set on stop, cleared on un-stop, kept when the same flag is saved
            ' again. Un-stopping does not restore IsQuickItem.
            cmd.Parameters.Add("@s", SqlDbType.Bit).Value = stopped
            cmd.Parameters.Add("@emp", SqlDbType.Int).Value = If(employeeId > 0, CType(employeeId, Object), DBNull.Value)
            cmd.Parameters.Add("@id", SqlDbType.Int).Value = productId
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Module
