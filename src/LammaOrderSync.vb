' Pulls new orders from LammaClient into the local WhatsApp order inbox and pushes order stage
' changes back. PullAsync takes two guards, an in-process flag and a SQL Server session app lock,
' before it records anything. For each fetched order it first checks the inbox and then the older
' CustomerRequest table, so an order already held is only acknowledged with its existing number.
' PushStagesAsync sends each pending stage and writes the local LammaOrderStage row only after
' that send succeeds.
Imports System.Data.SqlClient
Imports System.Threading

Public Module LammaOrderSync

    Private Const LockName As String = "TorreVel.LammaOrders"
    Public Const SourceWhatsAppAi As String = "واتساب — AI"
    Private Function FindLegacyRequestOrder(cn As SqlConnection, lammaId As String) As Integer
        ' Looks up an older CustomerRequest order by its LammaOrderId and returns 0 when there is
        ' none. The SQL text runs only if both the table and the column exist, so databases
        ' without them also get 0.
        Using cmd As New SqlCommand(
            "IF OBJECT_ID('dbo.CustomerRequest','U') IS NOT NULL AND COL_LENGTH('dbo.CustomerRequest','LammaOrderId') IS NOT NULL " &
            "EXEC sp_executesql N'SELECT TOP 1 ISNULL(OrderNo, ID) FROM dbo.CustomerRequest WHERE LammaOrderId=@L ORDER BY ID', N'@L NVARCHAR(40)', @L", cn)
            cmd.Parameters.AddWithValue("@L", lammaId)
            Dim r = cmd.ExecuteScalar()
            If r Is Nothing OrElse r Is DBNull.Value Then Return 0
            Return Convert.ToInt32(r)
        End Using
    End Function
    ''' <summary>
    ''' Set to 1 while PullAsync runs so overlapping calls in this process return at once.
    ''' </summary>
    Private _running As Integer

    ''' <summary>
    ''' Keeps only digits and turns a 12-digit number that starts with 20 into a local 0-prefixed
    ''' form, e.g. "+20 100 123 4567" gives "201001234567" and then "01001234567". Any other length
    ''' is returned as plain digits, and Nothing gives "".
    ''' </summary>
    Public Function ToLocalPhone(phone As String) As String
        If phone Is Nothing Then phone = ""
        Dim digits As String = New String(phone.Where(Function(c) Char.IsDigit(c)).ToArray())
        If digits.StartsWith("20") AndAlso digits.Length = 12 Then Return "0" & digits.Substring(2)
        Return digits
    End Function

    Public Class PulledOrder
        Public Property LammaId As String = ""
        Public Property OrderId As Integer
        Public Property OrderNo As Integer
        Public Property CustomerName As String = ""
        Public Property Lines As List(Of String) = New List(Of String)()
        Public Property AvailableCount As Integer
        Public Property MissingCount As Integer
        Public Property Delivery As Boolean
    End Class

    Public Async Function PullAsync(connectionString As String) As Task(Of List(Of PulledOrder))
        Dim done As New List(Of PulledOrder)()
        ' Exchange returns the old value, so a result of 1 means another pull is in progress. The
        ' Finally at the end resets the flag even after the early returns below.
        If Interlocked.Exchange(_running, 1) = 1 Then Return done
        Try
            Dim conf = LammaClient.TryLoadConfig()
            If conf Is Nothing OrElse Not conf.Enabled OrElse Not conf.HasKey Then Return done

            Dim orders = Await LammaClient.GetNewOrdersAsync(conf)
            If orders.Count = 0 Then Return done

            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' قفل تطبيقي على مستوى الجلسة يمنع تشغيلين متزامنين للسحب
                Using lockCmd As New SqlCommand(
                        "DECLARE @r INT; EXEC @r = sp_getapplock @Resource=@Res, @LockMode='Exclusive', @LockOwner='Session', @LockTimeout=0; SELECT @r", cn)
                    lockCmd.Parameters.AddWithValue("@Res", LockName)
                    ' With @LockTimeout=0, sp_getapplock returns a negative code at once when
                    ' another session holds the lock, and this pull then ends with an empty list.
                    If Convert.ToInt32(lockCmd.ExecuteScalar()) < 0 Then Return done
                End Using
                Try
                If Not WhatsAppOrderInbox.IsInboxReady(cn) Then Return done

                For Each o As Newtonsoft.Json.Linq.JObject In orders.OfType(Of Newtonsoft.Json.Linq.JObject)()
                    Dim lammaId As String = o.Value(Of String)("id")
                    If String.IsNullOrWhiteSpace(lammaId) Then Continue For

                    ' An order that is already in the inbox is acknowledged again with its stored
                    ' number instead of being recorded twice.
                    Dim existing = WhatsAppOrderInbox.FindOrderByLammaId(cn, lammaId)
                    If existing > 0 Then
                        Await LammaClient.MarkOrderReceivedAsync(conf, lammaId, WhatsAppOrderInbox.FormatOrderNo(existing))
                        Continue For
                    End If

                    ' أوردر العملاء القديم المسجل في dbo.CustomerRequest
                    Dim legacyReq = LammaOrderSync.FindLegacyRequestOrder(cn, lammaId)
                    If legacyReq > 0 Then
                        Await LammaClient.MarkOrderReceivedAsync(conf, lammaId, CustomerRequestHelper.FormatRequestNo(legacyReq))
                        Continue For
                    End If

                    Dim rec As PulledOrder
                    Try
                        ' A failed insert is logged and skipped without acknowledging the order.
                        rec = WhatsAppOrderInbox.RecordOrder(cn, o)
                    Catch ex As Exception
                        OpenPerfTrace.LogLine("Background", "WhatsApp order " & lammaId & " not recorded: " & ex.Message)
                        Continue For
                    End Try
                    If rec Is Nothing Then Continue For

                    ' Exceptions from MarkOrderReceivedAsync are not caught in this loop, so one
                    ' ends the whole pull after the Finally blocks release the lock and the flag.
                    Await LammaClient.MarkOrderReceivedAsync(conf, lammaId, WhatsAppOrderInbox.FormatOrderNo(rec.OrderId))
                    done.Add(rec)
                Next
                Finally
                    Using relCmd As New SqlCommand("EXEC sp_releaseapplock @Resource=@Res, @LockOwner='Session'", cn)
                        relCmd.Parameters.AddWithValue("@Res", LockName)
                        Try
                            relCmd.ExecuteNonQuery()
                        Catch
                            ' لو الاتصال مقطوع، SQL Server يحرر قفل الجلسة لوحده عند انتهائها
                        End Try
                    End Using
                End Try
            End Using
        Finally
            Interlocked.Exchange(_running, 0)
        End Try
        Return done
    End Function


    Public Async Function PushStagesAsync(connectionString As String) As Task(Of Integer)
        Dim pushed As Integer = 0
        Dim conf = LammaClient.TryLoadConfig()
        If conf Is Nothing OrElse Not conf.Enabled OrElse Not conf.HasKey Then Return 0

        ' Item1 is the service id, Item2 is the stage, and Item3 is the invoice number.
        Dim todo As List(Of Tuple(Of String, String, String))
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Item1 is both the LammaOrderId key for the update and the id sent to the push call.
            todo = WhatsAppOrderInbox.LoadPendingStages(cn)
            For Each x In todo
                Try
                    Await LammaClient.PushStageAsync(conf, x.Item1, x.Item2, x.Item3)
                    ' Upserts the last pushed stage. The insert branch sets only LammaOrderId and
                    ' Stage.
                    Using upd As New SqlCommand("UPDATE dbo.LammaOrderStage SET Stage=@S, PushedAt=GETDATE() WHERE LammaOrderId=@Id; IF @@ROWCOUNT = 0 INSERT dbo.LammaOrderStage(LammaOrderId, Stage) VALUES (@Id, @S);", cn)
                        upd.Parameters.AddWithValue("@S", x.Item2)
                        upd.Parameters.AddWithValue("@Id", x.Item1)
                        upd.ExecuteNonQuery()
                    End Using
                    pushed += 1
                Catch ex As LammaClient.LammaException
                    OpenPerfTrace.LogLine("Background", "Lamma stage push skipped: " & ex.Message)
                End Try
            Next
        End Using
        ' Counts only pushes that completed with their stage row written.
        Return pushed
    End Function
End Module
