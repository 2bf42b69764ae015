' Shared helpers for stock voucher screens. GetUnitChoices builds the unit list from a product's
' three levels, and DisplayUnitFor uses it to pick how a base quantity is shown.
' GetProductBaseSellingPrice reads dbo.Product and divides the price by the level-1 factor from
' ProductUnitHelper. The remaining functions format expiry and quantity text and build the styled
' grid and labels the vouchers share.
Imports System.Data.SqlClient

Public Module StockVoucherCommon

    Public Class UnitChoice
        Public Property Level As Integer
        Public Property Name As String = ""
        Public Property Factor As Decimal = 1D

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Function GetUnitChoices(ByVal info As ProductUnitHelper.ProductUnitInfo) As List(Of UnitChoice)
        Dim choices As New List(Of UnitChoice)
        ' Levels are visited 1 to 3 in order. A level with the same name and factor as an earlier
        ' one is skipped, so the list can hold fewer than three entries.
        For level As Integer = 1 To 3
            Dim candidate As New UnitChoice With {
                .Level = level,
                .Name = ProductUnitHelper.GetUnitNameByLevel(info, level),
                .Factor = Math.Max(1D, ProductUnitHelper.GetFactorToSmall(info, level))}
            If Not choices.Any(Function(c) c.Factor = candidate.Factor AndAlso c.Name = candidate.Name) Then
                choices.Add(candidate)
            End If
        Next
        Return choices
    End Function

    Public Function DisplayUnitFor(ByVal info As ProductUnitHelper.ProductUnitInfo, ByVal baseQty As Decimal) As UnitChoice
        Dim choices = GetUnitChoices(info)
        For Each choice In choices
            Dim qty = baseQty / choice.Factor
            ' Returns the first choice that gives a whole quantity of at least 1, within 0.0001.
            ' With factors 12 then 1, a baseQty of 24 gives 2 of the first unit; 5 gives 5/12 for
            ' the first, so the second is chosen.
            If qty >= 1D AndAlso Math.Abs(qty - Decimal.Round(qty)) < 0.0001D Then Return choice
        Next
        ' The list is never empty, because level 1 is always added, so Last is the fallback when
        ' no unit divides evenly.
        Return choices.Last()
    End Function

    Public Function GetProductBaseSellingPrice(ByVal connectionString As String,
                                               ByVal productId As Integer) As Decimal
        Try
            Using con As New SqlConnection(connectionString)
                Using cmd As New SqlCommand("SELECT CAST(ISNULL(SellingPrice,0) AS DECIMAL(18,4)) FROM dbo.Product WHERE PID=@P", con)
                    cmd.Parameters.AddWithValue("@P", productId)
                    con.Open()
                    ' ISNULL keeps DBNull out. A missing product returns Nothing, which
                    ' Convert.ToDecimal turns into 0.
                    Dim price = Convert.ToDecimal(cmd.ExecuteScalar())
                    ' For example, a price of 120 with a level-1 factor of 12 returns 10.
                    Return price / Math.Max(1D, ProductUnitHelper.GetFactorToSmall(ProductUnitHelper.LoadProductUnitInfo(productId), 1))
                End Using
            End Using
        Catch
            ' Any connection, query or unit-lookup failure yields a price of 0 rather than an
            ' exception.
            Return 0D
        End Try
    End Function

    Public Function ExpiryCaption(ByVal value As Date?) As String
        ' A missing date gets a fixed caption instead of a month/year.
        Return If(value.HasValue, value.Value.ToString("MM/yyyy"), "بدون صلاحية")
    End Function

    Public Function QtyText(ByVal value As Decimal) As String
        ' Shows up to three decimals and drops trailing zeros, so 2.50 becomes "2.5".
        Return value.ToString("0.###")
    End Function

    ''' <summary>
    ''' ReadOnly is the inverse of editable. EditOnEnter starts editing as soon as a cell is
    ''' entered.
    ''' </summary>
    Public Function NewVoucherGrid(Optional ByVal editable As Boolean = False) As DataGridView
        Dim grid As New DataGridView With {
            .Dock = DockStyle.Fill,
            .ReadOnly = Not editable,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
            .BackgroundColor = Color.White,
            .EnableHeadersVisualStyles = False,
            .ColumnHeadersHeight = 32,
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing,
            .EditMode = DataGridViewEditMode.EditOnEnter
        }
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(40, 70, 70)
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9.5!, FontStyle.Bold)
        grid.RowTemplate.Height = 26
        Return grid
    End Function

    Public Function VoucherTitle(ByVal text As String) As Label
        Return New Label With {
            .Text = text,
            .Dock = DockStyle.Top,
            .Height = 46,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Tahoma", 16, FontStyle.Bold),
            .BackColor = Color.FromArgb(40, 70, 70),
            .ForeColor = Color.White
        }
    End Function

    Public Function VoucherCaption(ByVal text As String) As Label
        Return New Label With {
            .Text = text,
            .AutoSize = True,
            .Margin = New Padding(10, 9, 3, 0),
            .Font = New Font("Tahoma", 9.5!, FontStyle.Bold)
        }
    End Function

End Module
