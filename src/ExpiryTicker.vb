' Shows a strip of products whose stock expires soon, with the text scrolling across a custom
' canvas. ExpiryTicker queries stock movements on a worker thread and turns each result row into
' three coloured TickerTextRun pieces. It hands them to TickerCanvas, which measures the pieces
' after each content or font change and draws repeated copies shifted by an offset that a timer
' advances. Loading starts when the control first becomes visible and repeats on a half-hour
' timer, on the refresh button or through ApplySettings. An empty result or a failure replaces the
' runs with one static message.
Imports System.Data.SqlClient

''' <summary>
''' One coloured piece of ticker text; IsRightToLeft defaults to True and adds the RightToLeft flag
''' when the piece is measured and drawn.
''' </summary>
Public Class TickerTextRun
    Public ReadOnly Text As String
    Public ReadOnly Color As Color
    Public ReadOnly IsRightToLeft As Boolean
    Public Sub New(ByVal value As String, ByVal textColor As Color, Optional ByVal rtl As Boolean = True)
        Text = value
        Color = textColor
        IsRightToLeft = rtl
    End Sub
End Class

Public Class TickerCanvas
    Inherits Control

    ''' <summary>
    ''' Each tick moves the text 3 px, so at 45 ms the strip moves about 67 px per second.
    ''' </summary>
    Private ReadOnly animation As New Timer With {.Interval = 45}
    Private message As String = "أسعار السوق"
    Private scrolling As Boolean
    Private hovered As Boolean
    Private offset As Integer
    Private contentWidth As Integer
    ''' <summary>
    ''' Cached per-run pixel widths, kept parallel to runs; a count mismatch makes the next paint
    ''' remeasure them all.
    ''' </summary>
    Private runs As New List(Of TickerTextRun)
    Private runWidths As New List(Of Integer)

    ''' <summary>
    ''' Shared by every TickerCanvas, so the logged figures add up the paints of all instances.
    ''' </summary>
    Private Shared _paintCount As Integer
    Private Shared ReadOnly _paintClock As New Stopwatch()
    Private Shared _paintWindow As Stopwatch = Stopwatch.StartNew()

    Public Sub New()
        DoubleBuffered = True
        SetStyle(ControlStyles.ResizeRedraw, True)
        AddHandler animation.Tick, AddressOf AnimationTick
    End Sub

    Public Sub StartAnimation()
        animation.Start()
    End Sub

    ''' <summary>
    ''' Clearing runs switches painting to the single-message path; move picks a scrolling message
    ''' or a static, centred one.
    ''' </summary>
    Public Sub SetContent(ByVal value As String, ByVal move As Boolean)
        runs.Clear()
        runWidths.Clear()
        message = value
        AccessibleName = value
        scrolling = move
        offset = 0
        Invalidate()
    End Sub

    ''' <summary>
    ''' Copies the list so later changes by the caller don't reach the canvas; the joined text
    ''' becomes the accessible name and the run content always scrolls.
    ''' </summary>
    Public Sub SetRuns(ByVal values As List(Of TickerTextRun))
        runs = New List(Of TickerTextRun)(values)
        runWidths.Clear()
        message = String.Concat(values.ConvertAll(Function(run) run.Text))
        AccessibleName = message
        scrolling = True
        offset = 0
        Invalidate()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        ' Widths depend on the font, so clearing them forces a remeasure on the next paint.
        If runWidths IsNot Nothing Then runWidths.Clear()
    End Sub

    Private Function RunFlags(ByVal run As TickerTextRun) As TextFormatFlags
        Dim flags = TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding
        If run.IsRightToLeft Then flags = flags Or TextFormatFlags.RightToLeft
        Return flags
    End Function

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        hovered = True
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        hovered = False
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        _paintClock.Start()
        Try
            PaintTicker(e)
        Finally
            _paintClock.Stop()
            _paintCount += 1
            ' The window is checked only when a paint happens, so a log line comes on the first
            ' paint after 60 s, not exactly every minute; the counters then restart for a new
            ' window.
            If _paintWindow.ElapsedMilliseconds >= 60000 Then
                OpenPerfTrace.LogLine("Ticker", _
                    "moving bars: " & _paintCount & " paints in " & _
                    (_paintWindow.ElapsedMilliseconds \ 1000) & " s, UI time " & _
                    _paintClock.ElapsedMilliseconds & " ms")
                _paintClock.Reset()
                _paintCount = 0
                _paintWindow.Restart()
            End If
        End Try
    End Sub

    Private Sub PaintTicker(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim flags = TextFormatFlags.NoPrefix Or TextFormatFlags.RightToLeft Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding

        If runs.Count > 0 Then
            ' Runs are measured only after SetRuns, SetContent or a font change empties the cache,
            ' while a plain message is remeasured on every paint.
            If runWidths.Count <> runs.Count Then
                contentWidth = 0
                runWidths.Clear()
                For Each run In runs
                    Dim pieceWidth = TextRenderer.MeasureText(e.Graphics, run.Text, Font, New Size(Integer.MaxValue, Height), RunFlags(run)).Width
                    runWidths.Add(pieceWidth)
                    contentWidth += pieceWidth
                Next
            End If
        Else
            contentWidth = TextRenderer.MeasureText(e.Graphics, message, Font, New Size(Integer.MaxValue, Height), flags).Width
        End If

        ' Centres the text vertically and clamps to 0 when the font is taller than the control.
        Dim textY = Math.Max(0, (Height - Font.Height) \ 2)
        If scrolling Then
            ' The 80 px gap separates consecutive copies; AnimationTick wraps the offset at the
            ' same width, so the reset lines up with the next copy and the loop looks seamless.
            Dim loopWidth = contentWidth + 80
            ' Copies are drawn from right to left until one would lie fully off the left edge. For
            ' Width 500, contentWidth 300 and offset 0: x is 200, then -180, then -560, which
            ' stops the loop, so two copies are drawn.
            Dim x = Width - contentWidth + offset
            While x > -contentWidth
                If runs.Count = 0 Then
                    TextRenderer.DrawText(e.Graphics, message, Font, New Point(x, textY), ForeColor, flags)
                Else
                    ' Runs are laid out from the copy's right edge leftward, so the first run sits
                    ' rightmost as right-to-left reading expects; runs outside 0..Width are
                    ' skipped.
                    Dim piece = x + contentWidth
                    For i = 0 To runs.Count - 1
                        piece -= runWidths(i)
                        If piece < Width AndAlso piece + runWidths(i) > 0 Then
                            Dim run = runs(i)
                            TextRenderer.DrawText(e.Graphics, run.Text, Font, New Point(piece, textY), run.Color, RunFlags(run))
                        End If
                    Next
                End If
                x -= loopWidth
            End While
        Else
            ' A static message is centred and cut with an ellipsis when it is wider than the
            ' control.
            TextRenderer.DrawText(e.Graphics, message, Font, ClientRectangle, ForeColor, flags Or TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.EndEllipsis)
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then animation.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub AnimationTick(ByVal sender As Object, ByVal e As EventArgs)
        ' Scrolling pauses while the mouse is over the strip, while it is hidden, and while none
        ' of the application's forms is active.
        If Not scrolling OrElse hovered OrElse Not Visible Then Return
        If Form.ActiveForm Is Nothing Then Return
        offset += 3
        ' Wrapping at contentWidth + 80 keeps the offset bounded and matches the copy spacing in
        ' PaintTicker.
        If offset >= contentWidth + 80 Then offset = 0
        Invalidate()
    End Sub
End Class

Public Class ExpiryTicker
    Inherits UserControl

    ''' <summary>
    ''' One query result: a product's summed balance for one expiry month, with its unit definitions
    ''' for display.
    ''' </summary>
    Private Class ExpiringRow
        Public Name As String
        Public ExpiryDate As Date
        Public Qty As Decimal
        Public Units As ProductUnitHelper.ProductUnitInfo
    End Class

    Public Shared Event SettingsChanged As EventHandler

    Public Shared Sub NotifySettingsChanged()
        ' Raised with no sender to every subscriber of the shared event.
        RaiseEvent SettingsChanged(Nothing, EventArgs.Empty)
    End Sub

    Private ReadOnly titleLabel As New Label
    Private ReadOnly countLabel As New Label
    Private ReadOnly refreshButton As New Button
    Private ReadOnly canvas As New TickerCanvas
    ''' <summary>
    ''' Refreshes every 30 minutes while the control is visible.
    ''' </summary>
    Private ReadOnly refreshTimer As New Timer With {.Interval = 30 * 60 * 1000}
    Private loading As Boolean
    Private started As Boolean

    Public Sub New()
        Height = 37
        Padding = New Padding(2)
        DoubleBuffered = True
        BackColor = Color.FromArgb(255, 247, 237)
        ForeColor = Color.Black
        Font = New Font("Tahoma", 10, FontStyle.Bold)

        titleLabel.Dock = DockStyle.Right
        titleLabel.Width = 190
        titleLabel.TextAlign = ContentAlignment.MiddleCenter
        titleLabel.RightToLeft = RightToLeft.Yes
        titleLabel.BackColor = Color.FromArgb(194, 65, 12)
        titleLabel.ForeColor = Color.White

        countLabel.Dock = DockStyle.Right
        countLabel.Width = 60
        countLabel.TextAlign = ContentAlignment.MiddleCenter
        countLabel.Text = "—"

        refreshButton.Text = "تحديث"
        refreshButton.Dock = DockStyle.Left
        refreshButton.Width = 100
        refreshButton.FlatStyle = FlatStyle.Flat
        refreshButton.FlatAppearance.BorderColor = Color.FromArgb(194, 65, 12)
        refreshButton.BackColor = BackColor

        canvas.Dock = DockStyle.Fill
        canvas.Font = Font
        canvas.BackColor = BackColor
        canvas.ForeColor = ForeColor
        ' The Fill control is added first so it docks last and takes only the space the
        ' edge-docked controls leave; the title ends up at the outer right edge with the count
        ' beside it.
        Controls.Add(canvas)
        Controls.Add(countLabel)
        Controls.Add(titleLabel)
        Controls.Add(refreshButton)

        UpdateTitle()
        AddHandler refreshButton.Click, Sub() RefreshItems()
        AddHandler refreshTimer.Tick, Sub() RefreshItems()
    End Sub

    Private Sub UpdateTitle()
        titleLabel.Text = "أصناف تنتهي خلال " & AppRuntimeSettings.GetExpiryTickerDays().ToString() & " يوم"
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using pen As New Pen(Color.FromArgb(194, 65, 12), 2)
            e.Graphics.DrawRectangle(pen, 1, 1, Math.Max(0, Width - 2), Math.Max(0, Height - 2))
        End Using
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If DesignMode Then Return
        ' The started flag makes each visible period start loading once; hiding stops the refresh
        ' timer and clears the flag, so showing the control again reloads at once. The canvas
        ' timer keeps running but does nothing while hidden.
        If Visible AndAlso Not started Then
            started = True
            canvas.StartAnimation()
            refreshTimer.Start()
            RefreshItems()
        ElseIf Not Visible Then
            refreshTimer.Stop()
            started = False
        End If
    End Sub

    Public Sub MatchLook(ByVal barHeight As Integer, ByVal movingTextFont As Font, ByVal labelFont As Font)
        ' A non-positive height or a Nothing font leaves the current value; a new canvas font also
        ' clears its cached widths.
        If barHeight > 0 Then Height = barHeight
        If labelFont IsNot Nothing Then
            Font = labelFont
            titleLabel.Font = labelFont
            countLabel.Font = labelFont
            refreshButton.Font = labelFont
        End If
        If movingTextFont IsNot Nothing Then canvas.Font = movingTextFont
    End Sub

    Public Sub ApplySettings()
        UpdateTitle()
        ' Only reloads when the control is active, so settings changes made while it is hidden
        ' wait for the next show.
        If started Then RefreshItems()
    End Sub

    Private Shared Function CompactUnits(ByVal info As ProductUnitHelper.ProductUnitInfo, ByVal baseQty As Decimal) As String
        Dim largeQty As Decimal
        Dim mediumQty As Decimal
        Dim smallQty As Decimal
        ' The helper fills the three level quantities by reference; only non-zero levels are
        ' shown, formatted to at most two decimals, such as 2.5 or 3.
        ProductUnitHelper.GetUnitBreakdownValues(info, baseQty, largeQty, mediumQty, smallQty)
        Dim parts As New List(Of String)
        Dim units = {ProductUnitHelper.GetUnitNameByLevel(info, 1), ProductUnitHelper.GetUnitNameByLevel(info, 2), ProductUnitHelper.GetUnitNameByLevel(info, 3)}
        Dim qtys = {largeQty, mediumQty, smallQty}
        For level = 0 To 2
            If qtys(level) <> 0D Then parts.Add(qtys(level).ToString("0.##") & " " & units(level))
        Next
        ' If no level is non-zero, the raw base quantity is shown without unit names.
        If parts.Count = 0 Then Return baseQty.ToString("0.##")
        Return String.Join(" و ", parts)
    End Function

    Private Shared Function LoadExpiringRows(ByVal connectionString As String, ByVal days As Integer) As List(Of ExpiringRow)
        Dim result As New List(Of ExpiringRow)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Movements are grouped by product and expiry month (the DATEADD/DATEDIFF pair
            ' truncates to the month's first day), keeping the earliest date and positive
            ' balances. The cutoff is exclusive, so with @Days 30 expiries up to today plus 30
            ' days are included, already expired ones too. A product can return one row per month.
            Using cmd As New SqlCommand("
SELECT TOP 300 p.PID, RTRIM(ISNULL(p.ProductName, N'')) AS ProductName, b.ExpiryDate, b.Qty,
       p.LargeUnitName, p.MediumUnitName, p.SmallUnitName, p.LargeUnitQty, p.MediumUnitQty, p.SmallUnitQty
FROM (SELECT sm.ProductID, MIN(sm.ExpiryDate) AS ExpiryDate, SUM(sm.SignedQty) AS Qty
      FROM dbo.StockMovement sm
      WHERE sm.ExpiryDate IS NOT NULL AND sm.ExpiryDate < DATEADD(day, @Days + 1, CAST(GETDATE() AS date))
      GROUP BY sm.ProductID, DATEADD(month, DATEDIFF(month, 0, sm.ExpiryDate), 0)
      HAVING SUM(sm.SignedQty) > 0.0001) b
JOIN dbo.Product p ON p.PID = b.ProductID
ORDER BY b.ExpiryDate, p.ProductName;", cn)
                cmd.CommandTimeout = 60
                cmd.Parameters.AddWithValue("@Days", CType(days, Object))
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        ' Columns are read by position, matching the SELECT order; missing unit
                        ' names become empty and missing unit quantities become 1.
                        Dim info As New ProductUnitHelper.ProductUnitInfo With {
                            .LargeUnitName = If(reader.IsDBNull(4), "", Convert.ToString(reader.Item(4)).Trim()),
                            .MediumUnitName = If(reader.IsDBNull(5), "", Convert.ToString(reader.Item(5)).Trim()),
                            .SmallUnitName = If(reader.IsDBNull(6), "", Convert.ToString(reader.Item(6)).Trim()),
                            .LargeUnitQty = If(reader.IsDBNull(7), 1D, Convert.ToDecimal(reader.Item(7))),
                            .MediumUnitQty = If(reader.IsDBNull(8), 1D, Convert.ToDecimal(reader.Item(8))),
                            .SmallUnitQty = If(reader.IsDBNull(9), 1D, Convert.ToDecimal(reader.Item(9)))}
                        ' A normalization failure is ignored so the row is still listed with its
                        ' raw unit data.
                        Try
                            ProductUnitHelper.NormalizeUnitInfo(info)
                        Catch
                        End Try
                        Dim row As New ExpiringRow With {
                            .Name = Convert.ToString(reader.Item(1)),
                            .ExpiryDate = Convert.ToDateTime(reader.Item(2)),
                            .Qty = Convert.ToDecimal(reader.Item(3)),
                            .Units = info}
                        result.Add(row)
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    Public Async Sub RefreshItems()
        ' The loading flag stops overlapping queries from the timer, the button and ApplySettings;
        ' Finally resets it even on the early Return paths.
        If loading OrElse IsDisposed Then Return
        loading = True
        UpdateTitle()
        Dim days = AppRuntimeSettings.GetExpiryTickerDays()
        Dim connectionString = cs
        Try
            ' The query runs on the thread pool with local copies of the inputs; the code after
            ' Await runs on the UI thread again, where it checks whether the control was disposed
            ' during the query.
            Dim rows = Await Task.Run(Function() LoadExpiringRows(connectionString, days))
            If IsDisposed Then Return

            countLabel.Text = rows.Count.ToString()
            If rows.Count = 0 Then
                canvas.SetContent("مفيش أصناف رصيدها بينتهي خلال " & days.ToString() & " يوم", False)
                Return
            End If

            Dim today = Date.Today
            Dim runList As New List(Of TickerTextRun)
            For Each row In rows
                Dim expiryDay = row.ExpiryDate.Date
                ' An expiry stored as the 1st of a month is counted to that month's last day; in a
                ' 30-day month that adds 29 days.
                If expiryDay.Day = 1 Then
                    expiryDay = New Date(expiryDay.Year, expiryDay.Month, Date.DaysInMonth(expiryDay.Year, expiryDay.Month))
                End If
                Dim daysLeft = CInt((expiryDay - today).TotalDays)
                Dim statusText As String
                Dim statusColor As Color
                ' Expired and expiring-today rows are red, rows with 30 days or fewer left are
                ' orange, and later ones are dark.
                If daysLeft < 0 Then
                    statusText = "منتهي من " & (-daysLeft).ToString() & " يوم"
                    statusColor = Color.FromArgb(185, 28, 28)
                ElseIf daysLeft = 0 Then
                    statusText = "بينتهي النهارده"
                    statusColor = Color.FromArgb(185, 28, 28)
                Else
                    statusText = "باقي " & daysLeft.ToString() & " يوم"
                    statusColor = If(daysLeft <= 30, Color.FromArgb(194, 65, 12), Color.FromArgb(30, 41, 59))
                End If

                Dim compactUnitText = ""
                ' If splitting into units throws, the plain balance is shown instead.
                Try
                    compactUnitText = CompactUnits(row.Units, row.Qty)
                Catch
                    compactUnitText = row.Qty.ToString("0.##")
                End Try
                ' Each row becomes three runs: black details showing the expiry as month/year, the
                ' coloured status, then an orange separator before the next row.
                runList.Add(New TickerTextRun(row.Name & "   |   صلاحية " & row.ExpiryDate.ToString("MM/yyyy") & "   |   الرصيد: " & compactUnitText & "   |   ", Color.Black))
                runList.Add(New TickerTextRun(statusText, statusColor))
                runList.Add(New TickerTextRun("     ◆     ", Color.FromArgb(194, 65, 12)))
            Next
            canvas.SetRuns(runList)
        Catch ex As Exception
            ' Any load failure shows a static retry prompt in place of the list.
            If Not IsDisposed Then canvas.SetContent("تعذر تحميل الأصناف اللي قربت تنتهي — اضغط تحديث", False)
        Finally
            loading = False
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then refreshTimer.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
