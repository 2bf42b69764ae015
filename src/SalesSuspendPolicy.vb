' Stores the suspended-sales mode as an int on the first dbo.Company row by ID, adding the column
' with default 0 on first use. The same module gates deleting and editing suspended sales. For
' that check, it reads the current user's name and type from the labels of the first open
' frmMainMenu. Admin always passes; other users need the matching permission key. The Ensure
' functions show a warning when permission is denied.
Imports System.Data.SqlClient

Public Module SalesSuspendPolicy

    Private Const ModeColumn As String = "SalesSuspendMode"

    ' الإعدادات تحفظ على جدول الشركة (dbo.Company) عمود SalesSuspendMode
    ' (int): 0 = المعلقة توقف التأثير على الكل (افتراضي)، 1 = المعلقة
    ' توقف كل شيء ما عدا رصيد العملاء المديون.

    ' مفتاح الصلاحية الخاص بحذف فاتورة معلقة (دائمًا يرجّع الكميات للمخزن)
    Public Const DeleteSuspendedPermissionKey As String = "sale_delete_invoice"
    Public Const EditSuspendedPermissionKey As String = "sale_edit_suspended"

    Private Sub EnsureSalesSuspendSchema(cn As SqlConnection)
        ' Adds the column only when the table exists and the column is missing, so calling this on
        ' every read and write is harmless.
        Using cmd As New SqlCommand("IF OBJECT_ID('dbo.Company','U') IS NOT NULL AND COL_LENGTH('dbo.Company','SalesSuspendMode') IS NULL ALTER TABLE dbo.Company ADD SalesSuspendMode int NOT NULL CONSTRAINT DF_Company_SalesSuspendMode DEFAULT(0);", cn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function GetSalesSuspendMode(connectionString As String) As SalesSuspendMode
        Try
            Using cn As New SqlConnection(connectionString)
                ' Schema is ensured before the SELECT, so older databases without the column can
                ' still be read.
                cn.Open() : EnsureSalesSuspendSchema(cn)
                Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(SalesSuspendMode,0) FROM dbo.Company ORDER BY ID", cn)
                    Dim v = cmd.ExecuteScalar()
                    ' ExecuteScalar returns Nothing when dbo.Company has no rows.
                    If v Is Nothing OrElse v Is DBNull.Value Then Return SalesSuspendMode.DeliveryOnly
                    ' A stored 1 maps to enum value 1; any other value, e.g. 2, maps to value 0.
                    Return CType(If(Convert.ToInt32(v) = 1, 1, 0), SalesSuspendMode)
                End Using
            End Using
        Catch
            ' Any failure, including a schema change that cannot be applied, falls back to
            ' DeliveryOnly rather than throwing.
            Return SalesSuspendMode.DeliveryOnly
        End Try
    End Function

    Public Sub SetSalesSuspendMode(connectionString As String, mode As SalesSuspendMode)
        Using cn As New SqlConnection(connectionString)
            cn.Open() : EnsureSalesSuspendSchema(cn)
            Using cmd As New SqlCommand("UPDATE dbo.Company SET SalesSuspendMode=@V WHERE ID=(SELECT TOP 1 ID FROM dbo.Company ORDER BY ID)", cn)
                ' Only AllExceptCredit is stored as 1; every other mode is stored as 0.
                cmd.Parameters.AddWithValue("@V", If(mode = SalesSuspendMode.AllExceptCredit, 1, 0))
                ' With no company row, the UPDATE touches nothing and the caller gets an
                ' exception. Unlike the getter, errors here propagate.
                If cmd.ExecuteNonQuery() = 0 Then Throw New InvalidOperationException("احفظ بيانات الشركة أولًا.")
            End Using
        End Using
    End Sub

    ' حذف فاتورة المبيعات (معلقة كانت أو عادية) مسموح بس لو عند المستخدم
    ' صلاحية «إمكانية حذف فاتورة بيع». الأدمن دايمًا يقدر.
    Public Function CurrentUserCanDeleteSuspendedSale(connectionString As String) As Boolean
        Dim userName As String = "", userType As String = ""
        ' Only the first frmMainMenu found is read. If none is open, both values stay empty and
        ' the check falls through to the permission lookup with an empty user name.
        For Each f As Form In System.Windows.Forms.Application.OpenForms
            Dim mm = TryCast(f, frmMainMenu)
            If mm Is Nothing Then Continue For
            If mm.lblUser IsNot Nothing Then userName = (mm.lblUser.Text & "").Trim()
            If mm.lblUserType IsNot Nothing Then userType = (mm.lblUserType.Text & "").Trim()
            Exit For
        Next
        ' The Admin type is matched without regard to case and skips the permission lookup
        ' entirely.
        If userType.Equals("Admin", System.StringComparison.OrdinalIgnoreCase) Then Return True
        Return EmployeeHelper.UserHasPermissionKey(connectionString, userName, DeleteSuspendedPermissionKey)
    End Function

    Public Function EnsureCanDeleteSuspendedSale(connectionString As String) As Boolean
        If CurrentUserCanDeleteSuspendedSale(connectionString) Then Return True
        ' Shows a warning and returns False, so the caller can simply abort when the result is
        ' False.
        MessageBox.Show("حذف الفاتورة المعلقة بيرجّع أصنافها للمخزن، ومسموح بس لمن عنده صلاحية «إمكانية حذف فاتورة بيع».", "صلاحية الحذف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function
    ''' <summary>
    ''' Mirrors the delete check but tests EditSuspendedPermissionKey.
    ''' </summary>
    Public Function CurrentUserCanEditSuspendedSale(connectionString As String) As Boolean
        Dim userName As String = "", userType As String = ""
        For Each f As Form In System.Windows.Forms.Application.OpenForms
            Dim mm = TryCast(f, frmMainMenu)
            If mm Is Nothing Then Continue For
            If mm.lblUser IsNot Nothing Then userName = (mm.lblUser.Text & "").Trim()
            If mm.lblUserType IsNot Nothing Then userType = (mm.lblUserType.Text & "").Trim()
            Exit For
        Next
        If userType.Equals("Admin", System.StringComparison.OrdinalIgnoreCase) Then Return True
        Return EmployeeHelper.UserHasPermissionKey(connectionString, userName, EditSuspendedPermissionKey)
    End Function

    ''' <summary>
    ''' Same pattern as EnsureCanDeleteSuspendedSale, with the edit permission and its own message.
    ''' </summary>
    Public Function EnsureCanEditSuspendedSale(connectionString As String) As Boolean
        If CurrentUserCanEditSuspendedSale(connectionString) Then Return True
        MessageBox.Show("تعديل أصناف الفاتورة المعلقة مسموح بس لمن عنده صلاحية «تعديل فاتورة بيع معلقة».", "صلاحية التعديل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function
End Module
