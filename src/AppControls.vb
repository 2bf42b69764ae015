''' <summary>
''' Builds SQL LIKE patterns for product lookups and decides when lookup searches run and whether
''' their results still apply. LookupSearchTrigger watches a form's text boxes and waits 350 ms
''' after the last edit before a live search. When no search button is given, it also searches on
''' Enter. LookupQuerySession runs one SqlCommand on a worker thread and returns Nothing for any
''' query overtaken by a later Invalidate or LoadAsync. A caller can pass the session's Invalidate
''' as the trigger's invalidate callback so edits discard in-flight results.
''' </summary>
Public Module ProductSearchHelper
    Public Function BuildProductLookupSearchPattern(value As String) As String
        Dim mode = AppRuntimeSettings.GetProductLookupSearchMode()
        ' ContainsAll puts a leading % on the pattern so it matches anywhere in the value; any
        ' other mode matches only at the start.
        Return BuildProductSearchPattern(value, mode = ProductLookupSearchMode.ContainsAll)
    End Function

    Public Function BuildProductSearchPattern(value As String,
                                              Optional contains As Boolean = True) As String
        ' Null is treated as empty, and * becomes the % wildcard. For example, "ab*c" gives
        ' "%ab%c%" when contains is true and "ab%c%" when it is false.
        Dim pattern = (If(value, String.Empty)).Replace("*", "%")
        Return If(contains, "%", String.Empty) & pattern & "%"
    End Function
End Module

Public NotInheritable Class LookupSearchTrigger
    Implements IDisposable

    Private ReadOnly owner As Form
    Private ReadOnly delay As New Timer With {.Interval = 350}
    Private ReadOnly runSearch As Action
    Private ReadOnly ready As Func(Of Boolean)
    Private ReadOnly invalidate As Action
    Private ReadOnly inputs() As TextBoxBase
    Private ReadOnly searchButton As Button
    Public Property IsAutomatic As Boolean

    Public Sub New(form As Form,
                   search As Action,
                   canSearch As Func(Of Boolean),
                   fields() As TextBoxBase,
                   Optional button As Button = Nothing,
                   Optional invalidateQuery As Action = Nothing)

        owner = form : runSearch = search : ready = canSearch : inputs = fields : searchButton = button : invalidate = invalidateQuery
        AddHandler delay.Tick, AddressOf Tick
        AddHandler owner.VisibleChanged, AddressOf VisibilityChanged
        AddHandler owner.Disposed, AddressOf OwnerDisposed
        For Each box In inputs
            AddHandler box.TextChanged, AddressOf TextChanged
            ' Enter is handled only when there is no button. With a button, a click just stops the
            ' timer so no automatic search follows the manual one.
            If button Is Nothing Then AddHandler box.KeyDown, AddressOf KeyDown
        Next
        If button IsNot Nothing Then AddHandler button.Click, AddressOf StopPending
    End Sub

    Private Sub TextChanged(sender As Object, e As EventArgs)
        delay.Stop()
        invalidate?.Invoke()
        ' Stopping and then starting the timer restarts the wait on every keystroke, so the search
        ' fires 350 ms after the last change.
        If owner.Visible AndAlso AppRuntimeSettings.GetLiveLookupSearchEnabled() Then delay.Start()
    End Sub
    Private Sub KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Exit Sub
        e.SuppressKeyPress = True : delay.Stop()
        If ready() Then runSearch()
    End Sub
    Private Sub StopPending(sender As Object, e As EventArgs)
        delay.Stop()
    End Sub
    Private Sub Tick(sender As Object, e As EventArgs)
        If Not owner.Visible OrElse Not AppRuntimeSettings.GetLiveLookupSearchEnabled() Then delay.Stop() : Exit Sub
        ' The timer keeps running while ready returns False, so Tick retries every 350 ms until a
        ' search is allowed.
        If Not ready() Then Exit Sub
        ' IsAutomatic is True only while this call runs, so runSearch can tell a timer search from
        ' an Enter search.
        delay.Stop() : IsAutomatic = True
        Try
            runSearch()
        Finally
            IsAutomatic = False
        End Try
    End Sub
    Private Sub VisibilityChanged(sender As Object, e As EventArgs)
        If owner.Visible Then Exit Sub
        delay.Stop() : invalidate?.Invoke()
    End Sub
    Private Sub OwnerDisposed(sender As Object, e As EventArgs)
        Dispose()
    End Sub
    ''' <summary>
    ''' Unhooks the same handlers the constructor attached, using the same button condition. It runs
    ''' automatically when the owner form is disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        delay.Dispose()
        For Each box In inputs
            RemoveHandler box.TextChanged, AddressOf TextChanged
            If searchButton Is Nothing Then RemoveHandler box.KeyDown, AddressOf KeyDown
        Next
        If searchButton IsNot Nothing Then RemoveHandler searchButton.Click, AddressOf StopPending
        RemoveHandler owner.VisibleChanged, AddressOf VisibilityChanged
        RemoveHandler owner.Disposed, AddressOf OwnerDisposed
    End Sub
End Class

Public NotInheritable Class LookupQuerySession
    Private generation As Integer
    Private activeCommand As SqlClient.SqlCommand

    Public ReadOnly Property HasActiveQuery As Boolean
        Get
            Return activeCommand IsNot Nothing
        End Get
    End Property

    Public Sub Invalidate()
        ' Any LoadAsync that captured an older generation will return Nothing instead of its
        ' table.
        generation += 1
        If activeCommand Is Nothing Then Exit Sub
        ' Cancelling only tries to stop the query; an error from Cancel is ignored.
        Try : activeCommand.Cancel() : Catch : End Try
    End Sub

    Public Async Function LoadAsync(connectionString As String, sql As String, configure As Action(Of SqlClient.SqlCommand)) As Task(Of Data.DataTable)
        Invalidate()
        Dim queryGeneration = generation
        Using con As New SqlClient.SqlConnection(connectionString)
            Using cmd As New SqlClient.SqlCommand(sql, con)
                configure?.Invoke(cmd)
                ' The command is published before Task.Run so that Invalidate, called from the UI
                ' thread, can cancel it mid-fill.
                activeCommand = cmd
                Try
                    Dim table = Await Task.Run(Function()
                                                   con.Open()
                                                   Dim result As New DataTable
                                                   Using adapter As New SqlClient.SqlDataAdapter(cmd)
                                                       adapter.Fill(result)
                                                   End Using
                                                   Return result
                                               End Function)
                    Return If(queryGeneration = generation, table, Nothing)
                Catch
                    ' Only the current query's errors reach the caller. A query that was
                    ' overtaken, for example one cancelled by Invalidate, returns Nothing quietly.
                    If queryGeneration = generation Then Throw
                    Return Nothing
                Finally
                    ' A newer LoadAsync may already have stored its own command here, so only this
                    ' call's command is cleared.
                    If activeCommand Is cmd Then activeCommand = Nothing
                End Try
            End Using
        End Using
    End Function
End Class
