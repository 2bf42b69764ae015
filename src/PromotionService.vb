' Provides SQL Server data access for promotion offers. EnsureAsync runs an embedded SQL script,
' TableAsync runs any parameterized query into a DataTable, and SaveAsync validates an offer and
' inserts it together with its product rows. Each method opens its own connection and disposes of
' it before returning, so no connection state is shared between calls.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection

Public Module PromotionService

    ' Creates the promotion tables from the embedded script
    Public Async Function EnsureAsync(connectionString As String) As Task
        ' The name must match a manifest resource in this assembly exactly.
        Using st = Assembly.GetExecutingAssembly().GetManifestResourceStream(
                "Sales_and_Inventory_System.FenvizoPromotions.sql")
            Using sr As New StreamReader(st)
                Using cn As New SqlConnection(connectionString)
                    Await cn.OpenAsync()
                    ' The whole script text is sent as one batch in a single command.
                    Using cmd As New SqlCommand(sr.ReadToEnd(), cn)
                        Await cmd.ExecuteNonQueryAsync()
                    End Using
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Loads every row into a disconnected DataTable before the reader and connection are disposed,
    ''' so callers can use the table after the method returns.
    ''' </summary>
    Public Async Function TableAsync(connectionString As String,
                                     sql As String,
                                     ParamArray parameters As SqlParameter()) As Task(Of DataTable)
        Using cn As New SqlConnection(connectionString)
            Await cn.OpenAsync()
            Using cmd As New SqlCommand(sql, cn)
                ' An SqlParameter can belong to only one command's collection, so callers need new
                ' parameter objects for each call.
                cmd.Parameters.AddRange(parameters)
                Using rdr = Await cmd.ExecuteReaderAsync()
                    Dim dt As New DataTable()
                    dt.Load(rdr)
                    Return dt
                End Using
            End Using
        End Using
    End Function

    ' Creates a promotion offer + its explicit product list in one transaction
    Public Async Function SaveAsync(connectionString As String, title As String,
                                    starts As Date, ends As Date, category As Integer?,
                                    kind As String, discount As Decimal, buy As Integer,
                                    gift As Integer, products As List(Of Integer)) As Task
        ' Only the date parts are compared, so an offer that starts and ends on the same day
        ' passes.
        If String.IsNullOrWhiteSpace(title) OrElse ends.Date < starts.Date Then _
            Throw New Exception("أدخل عنوان العرض وفترة صحيحة.")
        ' With a category the product list is ignored, and without one at least one product id is
        ' required.
        If Not category.HasValue AndAlso products.Count = 0 Then _
            Throw New Exception("حدد صنفًا واحدًا على الأقل.")
        ' Only Percent discounts are capped at 100. Buy 2 with gift 1 passes, and gift 0 fails.
        If discount < 0 OrElse (kind = "Percent" AndAlso discount > 100) OrElse
           buy < 1 OrElse gift < 1 Then _
            Throw New Exception("قيم العرض غير صحيحة.")
        Using cn As New SqlConnection(connectionString)
            Await cn.OpenAsync()
            Using tx = cn.BeginTransaction()
                Try
                    Dim id As Integer
                    Using cmd As New SqlCommand(
                        "INSERT dbo.FenvizoPromotion(Title,StartsOn,EndsOn,Scope,CategoryID,Kind,Discount,BuyQty,GiftQty) " &
                        "OUTPUT INSERTED.PromotionID " &
                        "VALUES(@title,@start,@end,@scope,@cat,@kind,@discount,@buy,@gift)", cn, tx)
                        cmd.Parameters.AddWithValue("@title", title.Trim())
                        cmd.Parameters.AddWithValue("@start", starts.Date)
                        cmd.Parameters.AddWithValue("@end", ends.Date)
                        cmd.Parameters.AddWithValue("@scope", If(category.HasValue, "Category", "Products"))
                        ' CObj gives both branches the type Object, so the boxed id and
                        ' DBNull.Value can share one If.
                        cmd.Parameters.AddWithValue("@cat", If(category.HasValue, CObj(category.Value), DBNull.Value))
                        cmd.Parameters.AddWithValue("@kind", kind)
                        cmd.Parameters.AddWithValue("@discount", discount)
                        cmd.Parameters.AddWithValue("@buy", buy)
                        cmd.Parameters.AddWithValue("@gift", gift)
                        ' OUTPUT INSERTED.PromotionID returns the new key as the scalar, and the
                        ' product rows use it to link to the offer.
                        id = CInt(Await cmd.ExecuteScalarAsync())
                        If Not category.HasValue Then
                            ' Distinct means a list of 3, 3 and 7 inserts only two rows.
                            For Each pid In products.Distinct()
                                Using productCmd As New SqlCommand(
                                    "INSERT dbo.FenvizoPromotionProduct VALUES(@offer,@product)", cn, tx)
                                    productCmd.Parameters.AddWithValue("@offer", id)
                                    productCmd.Parameters.AddWithValue("@product", pid)
                                    Await productCmd.ExecuteNonQueryAsync()
                                End Using
                            Next
                        End If
                    End Using
                    ' Commits only after the offer and every product row have been inserted.
                    tx.Commit()
                Catch
                    ' Undoes the offer and any product rows already written, then rethrows the
                    ' original exception.
                    tx.Rollback() : Throw
                End Try
            End Using
        End Using
    End Function

End Module
