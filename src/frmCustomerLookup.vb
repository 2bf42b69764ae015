Imports System.Data.SqlClient

''' <summary>
''' Picks a registered customer by part of the code, search code, name or phone. OK leaves the
''' choice in SelectedCode, SelectedName and SelectedPhone.
''' </summary>
Public Class frmCustomerLookup
    Inherits Form

    Friend ReadOnly txtSearch As New TextBox With {.Dock = DockStyle.Top}
    Friend ReadOnly dgw As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .MultiSelect = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White}
    Friend ReadOnly btnOk As New Button With {.Text = "اختيار", .Size = New Size(110, 32)}
    ''' <summary>
    ''' This timer delays the search: it only fires after typing stops for 300 ms.
    ''' </summary>
    Private ReadOnly _searchDelay As New Timer With {.Interval = 300}

    ''' <summary>
    ''' These stay empty unless Choose runs, so after Cancel or Esc the caller reads empty strings.
    ''' </summary>
    Public Property SelectedCode As String = ""
    Public Property SelectedName As String = ""
    Public Property SelectedPhone As String = ""

    Public Sub New()
        Text = "بحث عن عميل"
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(620, 420)
        ' KeyPreview lets the form's KeyDown handler see Enter and Down before the text box or
        ' grid handles them.
        KeyPreview = True
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 42, .Padding = New Padding(4)}
        Dim btnCancel As New Button With {.Text = "إلغاء", .Size = New Size(90, 32), .DialogResult = DialogResult.Cancel}
        buttons.Controls.AddRange({btnOk, btnCancel})
        ' The grid comes first so it is docked last and fills the space between the search box and
        ' the button bar.
        Controls.AddRange({dgw, buttons, txtSearch})
        ' Esc and the cancel button close the dialog with Cancel, without touching the Selected
        ' properties.
        CancelButton = btnCancel
        ' Each keystroke restarts the timer, so typing three letters quickly runs one query, not
        ' three.
        AddHandler txtSearch.TextChanged, Sub()
                                              _searchDelay.Stop()
                                              _searchDelay.Start()
                                          End Sub
        AddHandler _searchDelay.Tick, Sub()
                                          ' The timer is stopped inside Tick so each pause runs
                                          ' Search once, not every 300 ms.
                                          _searchDelay.Stop()
                                          Search()
                                      End Sub
        AddHandler btnOk.Click, Sub() Choose()
        AddHandler dgw.CellDoubleClick, Sub(s As Object, e As DataGridViewCellEventArgs) If e.RowIndex >= 0 Then Choose()
        AddHandler KeyDown, Sub(s As Object, e As KeyEventArgs)
                                ' Enter picks the current row from any control. Suppressing the
                                ' key stops the focused control from handling it as well. With no
                                ' rows, Choose returns and the dialog stays open.
                                If e.KeyCode = Keys.Enter Then
                                    e.SuppressKeyPress = True
                                    Choose()
                                ElseIf e.KeyCode = Keys.Down AndAlso txtSearch.Focused Then
                                    dgw.Focus()
                                End If
                            End Sub
        ' The timer is not part of a component container, so it is disposed along with the form.
        AddHandler Disposed, Sub() _searchDelay.Dispose()
    End Sub

    ''' <summary>
    ''' Stopping the timer stops the TextChanged it just triggered from running the same query
    ''' again, and Search runs at once so the grid is filled before the dialog is shown.
    ''' </summary>
    Public Sub SetInitialSearch(text As String)
        txtSearch.Text = If(text, "").Trim()
        _searchDelay.Stop()
        Search()
    End Sub

    ''' <summary>The first 200 registered customers matching the text, by name; the cash customer is left out.</summary>
    Friend Sub Search()
        Dim table As New DataTable()
        Using cn As New SqlConnection(cs)
            ' Choose reads the code, name and phone by position 0, 1 and 2, so the order of these
            ' columns must stay. The cash customers' codes are spliced into the SQL text. An empty
            ' search text makes @T empty and lists the first 200 customers. Otherwise the text
            ' must appear anywhere in one of the fields, and any % or _ the user types acts as a
            ' LIKE wildcard.
            Using da As New SqlDataAdapter("SELECT TOP 200 RTRIM(CustomerID) AS [الكود], RTRIM(ISNULL([Name],N'')) AS [الاسم], RTRIM(ISNULL(ContactNo,N'')) AS [الموبايل], RTRIM(ISNULL(Address,N'')) AS [العنوان] FROM dbo.Customer " &
                                           "WHERE RTRIM(CustomerID) NOT IN (" & CashCustomerHelper.CashCustomerCodesSqlList() & ") AND (@T=N'' OR CustomerID LIKE @Like OR [Name] LIKE @Like OR ContactNo LIKE @Like OR ISNULL(ContactNo2,N'') LIKE @Like OR ISNULL(CustomerSearchCode,N'') LIKE @Like) ORDER BY [Name]", cn)
                da.SelectCommand.Parameters.AddWithValue("@T", txtSearch.Text.Trim())
                da.SelectCommand.Parameters.AddWithValue("@Like", "%" & txtSearch.Text.Trim() & "%")
                da.Fill(table)
            End Using
        End Using
        ' Binding a new table makes its first row current, so pressing Enter right after a search
        ' picks the top match.
        dgw.DataSource = table
    End Sub

    Private Sub Choose()
        ' With an empty result there is no current row and nothing is chosen.
        If dgw.CurrentRow Is Nothing Then Return
        SelectedCode = Convert.ToString(dgw.CurrentRow.Cells(0).Value)
        SelectedName = Convert.ToString(dgw.CurrentRow.Cells(1).Value)
        SelectedPhone = Convert.ToString(dgw.CurrentRow.Cells(2).Value)
        ' Setting DialogResult on a modal form closes it with OK.
        DialogResult = DialogResult.OK
    End Sub

End Class
