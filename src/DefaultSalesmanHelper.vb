' Fills a combo box with salesmen to choose a default from, and reads the chosen Id back. The list
' starts with a placeholder row whose Id is 0, followed by named salesmen that pass the
' active-seller filter. Each name gets its Salesman_ID code added in parentheses when it has one.
' The saved default from AppRuntimeSettings is preselected.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Module DefaultSalesmanHelper

    Public Const NoDefaultSalesmanText As String = "أول مندوب في القائمة"

    Public Sub FillDefaultSalesmanCombo(combo As ComboBox, connectionString As String)
        Dim table As New DataTable()
        table.Columns.Add("Id", GetType(Integer))
        table.Columns.Add("Name", GetType(String))
        ' The placeholder row goes in before the query, so the list still has an entry when
        ' loading fails.
        table.Rows.Add(0, NoDefaultSalesmanText)

        Try
            Using connection As New SqlConnection(connectionString)
                Using command As New SqlCommand(
                    "SELECT SM_ID, RTRIM(ISNULL([Name],N'')) + " &
                    "CASE WHEN LTRIM(RTRIM(ISNULL(Salesman_ID,N''))) <> N'' " &
                    "THEN N' (' + RTRIM(Salesman_ID) + N')' ELSE N'' END " &
                    "FROM dbo.Salesman WHERE LTRIM(RTRIM(ISNULL([Name],N''))) <> N'' AND " & EmployeeHelper.ActiveSellerFilterSql("Salesman") & " ORDER BY [Name]",
                    connection)
                    connection.Open()
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            table.Rows.Add(CInt(reader.GetValue(0)), reader.GetString(1))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' After the warning, the combo is still bound and holds only the placeholder.
            MessageBox.Show(ex.Message, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        combo.DropDownStyle = ComboBoxStyle.DropDownList
        ' A control without a parent has no binding context, so it gets its own; SelectedValue can
        ' then be set before the form is shown.
        If combo.BindingContext Is Nothing OrElse combo.Parent Is Nothing Then
            combo.BindingContext = New BindingContext()
        End If
        combo.DataSource = table
        combo.DisplayMember = "Name"
        combo.ValueMember = "Id"
        Dim savedId As Integer = AppRuntimeSettings.GetDefaultSalesmanId()
        ' If the saved Id, say 7, has no row (for example, the salesman is no longer listed), Id 0
        ' is selected instead.
        combo.SelectedValue = If(table.Select("Id = " & savedId.ToString()).Length > 0, savedId, 0)
    End Sub

    Public Function SelectedDefaultSalesmanId(combo As ComboBox) As Integer
        If combo Is Nothing OrElse combo.SelectedValue Is Nothing OrElse IsDBNull(combo.SelectedValue) Then
            Return 0
        End If
        Return CInt(combo.SelectedValue)
    End Function

End Module
