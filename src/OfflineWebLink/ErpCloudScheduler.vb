' Runs the cloud sync automatically on a thirty-second timer until stopped. Start creates the
' timer once and keeps the connection string. Each tick skips when a pass is already running, when
' ErpCloudServiceSupport.IsInstalled is true, when settings are disabled, or before nextRunUtc.
' Otherwise it runs ErpCloudWorker.RunAsync and stores the outcome in LastMessage. Stop cancels
' the shared token and disposes the timer.
Namespace OfflineWebLink
Public Module ErpCloudScheduler
    Private timer As Threading.Timer
    Private stopping As New Threading.CancellationTokenSource
    ''' <summary>
    ''' Holds 0 or 1 and is only changed through Interlocked, so overlapping timer callbacks never
    ''' run two passes at once.
    ''' </summary>
    Private active As Integer
    Private connection As String
    Private nextRunUtc As Date = Date.MinValue
    Public LastMessage As String = ""
    Public Sub Start(connectionString As String)
        If timer IsNot Nothing Then Exit Sub
        connection = connectionString
        ' A cancelled source cannot be reset, so a Start after Stop needs a new one; otherwise
        ' every later tick would exit at once.
        If stopping.IsCancellationRequested Then stopping = New Threading.CancellationTokenSource
        timer = New Threading.Timer(AddressOf Tick, Nothing, 30000, 30000)
    End Sub
    Public Sub [Stop]()
        stopping.Cancel()
        If timer IsNot Nothing Then timer.Dispose()
        timer = Nothing
    End Sub
    Private Async Sub Tick(state As Object)
        If Threading.Interlocked.CompareExchange(active, 1, 0) <> 0 Then Exit Sub
        Try
            If ErpCloudServiceSupport.IsInstalled(connection) Then Exit Sub
            Dim settings = ErpCloudSettings.Load(connection)
            If Not settings.Enabled OrElse Date.UtcNow < nextRunUtc OrElse stopping.IsCancellationRequested Then Exit Sub
            ' Set before the run so a slow or failing pass still waits the full interval. With
            ' IntervalMinutes 0 the wait is 2 minutes.
            nextRunUtc = Date.UtcNow.AddMinutes(Math.Max(2, settings.IntervalMinutes))
            LastMessage = Await ErpCloudWorker.RunAsync(connection, settings, stopping.Token).ConfigureAwait(False)
        Catch ex As Exception
            ' Only InvalidOperationException text is shown, since RunAsync wraps its failures that
            ' way; other errors show just their type name.
            LastMessage = "المزامنة التلقائية لم تكتمل. راجع شاشة الربط. " & If(TypeOf ex Is InvalidOperationException, ex.Message, ex.GetType().Name)
        Finally
            ' Released in Finally so a failed or cancelled pass does not block later ticks.
            Threading.Interlocked.Exchange(active, 0)
        End Try
    End Sub
End Module
End Namespace
