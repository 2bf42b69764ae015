' Performs one sync pass. It opens the store, checks the server status against the branch identity
' and required versions, and reads a change snapshot. It captures those changes into pending
' batches, then sends each batch and acknowledges it. Progress goes to an optional callback, where
' percent -1 means indeterminate. Any failure is written to the store status and rethrown as
' InvalidOperationException.
Imports System.Threading
Imports Newtonsoft.Json.Linq

Namespace OfflineWebLink
''' <summary>
''' Manual or scheduled pass over the outbox: test the web connection, capture
''' missing revisions, then deliver the pending batches.
''' </summary>
Public Class ErpCloudWorker
    Public Shared Async Function RunAsync(connectionString As String, settings As ErpCloudSettings, cancel As CancellationToken, Optional allowLocalTest As Boolean = False, Optional progress As Action(Of String, Integer) = Nothing) As Task(Of String)
        ' A no-op callback lets every later step call progress without a null check.
        If progress Is Nothing Then
            progress = Sub(message, percent)
                       End Sub
        End If
        progress("جارٍ الاتصال بقاعدة البيانات", -1)
        Using store As New ErpCloudStore(connectionString)
            store.Bind(settings)
            Try
                cancel.ThrowIfCancellationRequested()
                Using transport As New ErpCloudTransport(settings, allowLocalTest)
                    Dim ready As JObject
                    progress("جارٍ التحقق من اتصال الويب وهوية الفرع", -1)
                    ready = Await transport.StatusAsync(cancel).ConfigureAwait(False)
                    ' Checked before any snapshot is read or captured, so a key for another source
                    ' leaves the store untouched.
                    If ready.Value(Of String)("source_identity") <> settings.SourceIdentity Then _
                        Throw New InvalidOperationException("مفتاح الربط يخص مصدرًا مختلفًا. لم يتم إرسال البيانات.")
                    If ready.Value(Of Integer)("purchase_orders_version") < 2 Then _
                        Throw New InvalidOperationException("حدّث ملفات ERP Cloud لدعم طلبات الشراء أولاً، ثم أعد المزامنة. لم يتم تعديل بيانات الويب.")
                    ' The server's version numbers become feature switches for the snapshot.
                    ' item_sales_version is passed as the raw number rather than a flag.
                    Dim changes = ErpCloudSnapshot.Read(store.Connection, settings.HistoryFrom, ready.Value(Of Integer)("analytics_version") >= 1, ready.Value(Of Integer)("analytics_version") >= 2, progress, ready.Value(Of Integer)("returns_version") >= 1, ready.Value(Of Integer)("reorder_version") >= 1, ready.Value(Of Integer)("item_sales_version"))
                    Dim captured = store.Capture(changes, progress)
                    store.RepairPending()
                    Dim delivered = 0, total = store.PendingCount()
                    progress("إرسال البيانات: 0 من " & total & " سجل", If(total = 0, -1, 0))
                    For Each row As DataRow In store.Pending().Rows
                        cancel.ThrowIfCancellationRequested()
                        ' A batch is acknowledged only after SendAsync completes. A failure or
                        ' cancellation mid-loop leaves it pending to be resent next pass.
                        Await transport.SendAsync(CStr(row("Body")), CStr(row("BatchId")), CInt(row("RecordCount")), cancel).ConfigureAwait(False)
                        store.Acknowledge(CLng(row("SequenceId")))
                        delivered += CInt(row("RecordCount"))
                        ' Max(1, total) guards the division; for example, 30 delivered of 120
                        ' gives Floor(25.0) = 25.
                        progress("إرسال البيانات: " & delivered & " من " & total & " سجل؛ المتبقي " & (total - delivered), CInt(Math.Floor(100.0 * delivered / Math.Max(1, total))))
                    Next
                    Dim result = "تم تجهيز " & captured & " تحديث، وإرسال " & delivered & ". المتبقي: " & store.PendingCount()
                    progress("جارٍ تأكيد نتيجة الدورة؛ المتبقي " & store.PendingCount() & " سجل", -1)
                    ' The heartbeat goes out only when nothing is left pending, so a partial pass
                    ' does not send one.
                    If store.PendingCount() = 0 Then Await transport.HeartbeatAsync(cancel).ConfigureAwait(False)
                    store.Status(result, store.PendingCount() = 0)
                    progress((If(store.PendingCount() = 0, "اكتملت المزامنة", "انتهت الدورة؛ توجد بيانات متبقية للدورة التالية")) & " — " & result, If(store.PendingCount() = 0, 100, CInt(Math.Floor(100.0 * delivered / Math.Max(1, total)))))
                    Return result
                End Using
            Catch ex As Exception
                ' Validation errors and transport failures both land here. The status is saved
                ' before rethrowing, and the InvalidOperationException wrapper lets the scheduler
                ' display this text.
                Dim text = ErpCloudTransport.DescribeFailure(ex) & " — قائمة الإرسال محفوظة."
                store.Status(text, False)
                Throw New InvalidOperationException(text, ex)
            End Try
        End Using
    End Function
End Class
End Namespace
