' Appends screen-opening timings to a per-day log file in a PerfLogs folder beside the executable.
' LogLine is the only writer; LogWhenIdle and the disposable step objects from StepTimer both
' finish by passing it an elapsed-milliseconds line. Appends are serialized through one lock, and
' any failure while building the path or writing is swallowed, so tracing never throws into the
' screen being measured.
Imports System.Diagnostics
Imports System.IO
Imports System.Text

''' <summary>
''' تتبع زمن فتح الشاشات — يكتب في PerfLogs\open_YYYYMMDD.log
''' للاختبار بعد بناء الشاشة الجديدة.
''' </summary>
Public Module OpenPerfTrace
    Private ReadOnly _lock As New Object

    Public Sub LogLine(screenName As String, text As String)
        Try
            Dim dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PerfLogs")
            Directory.CreateDirectory(dir)
            ' The file name is taken from the local date on every call, so a screen that is still
            ' opening after midnight writes into the next day's file.
            Dim logPath = Path.Combine(dir, "open_" & DateTime.Now.ToString("yyyyMMdd") & ".log")
            Dim line = DateTime.Now.ToString("HH:mm:ss.fff") & " [" & screenName & "] " & text & Environment.NewLine
            ' Only the append is locked, so concurrent callers cannot interleave partial lines in
            ' the same file.
            SyncLock _lock
                File.AppendAllText(logPath, line, Encoding.UTF8)
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>تسجيل إجمالي «جاهزية الشاشة» عند انتهاء رسم الدفعة الأولى (أول خمول واجهة).</summary>
    Public Sub LogWhenIdle(screenName As String, label As String, clock As Stopwatch)
        If clock Is Nothing Then Exit Sub
        ' The handler is declared before it is assigned so the lambda can unhook itself. It fires
        ' on the first Idle after this call, so it logs once, and the stopwatch keeps running.
        Dim hooked As EventHandler = Nothing
        hooked = Sub(sender, e)
                     RemoveHandler Application.Idle, hooked
                     LogLine(screenName, label & ": " & CStr(clock.ElapsedMilliseconds) & " ms")
                 End Sub
        AddHandler Application.Idle, hooked
    End Sub

    ''' <summary>
    ''' Meant for a Using block, where ending the block logs the step's duration.
    ''' </summary>
    Public Function StepTimer(screenName As String, stepName As String) As IDisposable
        Return New PerfStep(screenName, stepName)
    End Function

    Private NotInheritable Class PerfStep
        Implements IDisposable
        Private ReadOnly _screen As String
        Private ReadOnly _step As String
        Private ReadOnly _sw As Stopwatch
        Private _done As Boolean

        Public Sub New(screenName As String, stepName As String)
            _sw = Stopwatch.StartNew()
            _screen = screenName
            _step = stepName
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The flag makes repeated Dispose calls log only once.
            If _done Then Exit Sub
            _done = True
            _sw.Stop()
            LogLine(_screen, _step & ": " & CStr(_sw.ElapsedMilliseconds) & " ms")
        End Sub
    End Class
End Module
