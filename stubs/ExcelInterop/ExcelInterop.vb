' Stand-in for Microsoft.Office.Interop.Excel (Excel's COM automation library), which is not
' served and needs Excel itself. It holds only the Application, Workbook, Worksheet and Range
' members that frmFinancialPosition, frmSalesBasedReorder and frmSqlQueryRunner call, and does
' the real work by building the workbook with ClosedXML and writing it on SaveAs. Compiled into
' the program (see the Compile Include in src/SalesandInventorySystem.vbproj).
' These are plain .NET objects, not COM objects.
Imports System.Drawing
Imports ClosedXML.Excel

Namespace Global.Microsoft.Office.Interop.Excel

    Public Enum XlFileFormat
        xlOpenXMLWorkbook = 51
    End Enum

    Public Enum XlHAlign
        xlHAlignCenter = -4108
    End Enum

    Public Class Application
        Public Property DisplayAlerts As Boolean = True
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks()

        Public Sub Quit()
            Workbooks.CloseAll()
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly _books As New List(Of Workbook)()

        Public Function Add() As Workbook
            Dim book As New Workbook()
            _books.Add(book)
            Return book
        End Function

        Friend Sub CloseAll()
            For Each book In _books.ToArray()
                book.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbook
        Private ReadOnly _book As New XLWorkbook()
        Private ReadOnly _sheets As New List(Of Worksheet)()

        Friend Sub New()
            ' A new Excel workbook starts with one sheet.
            _sheets.Add(New Worksheet(_book.AddWorksheet("Sheet1")))
        End Sub

        Public ReadOnly Property Worksheets(index As Object) As Object
            Get
                ' Only a 1-based sheet number selects a sheet here. Excel's Worksheets also
                ' accepts a sheet name, which CInt rejects in this stub.
                Return _sheets(CInt(index) - 1)
            End Get
        End Property

        Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing)
            ' FileFormat is ignored and ClosedXML writes the workbook itself, whereas Excel uses
            ' FileFormat to choose the format it saves in.
            _book.SaveAs(CStr(Filename))
        End Sub

        ' Closing drops the workbook unsaved; the program saves with SaveAs first.
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            _book.Dispose()
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly _sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            _sheet = sheet
        End Sub

        Public Property Name As String
            Get
                Return _sheet.Name
            End Get
            Set(value As String)
                _sheet.Name = value
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(_sheet, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                ' Columns is the whole-sheet range here. Columns.AutoFit therefore works as in
                ' Excel, but Columns(n) does not give column n as Excel's does.
                Return Cells
            End Get
        End Property

        ' The range that spans both corner cells.
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                ' Only Range objects are taken as corners here. Excel also accepts address text
                ' such as "A1:C3", which this cast rejects.
                Dim a As Range = DirectCast(Cell1, Range)
                Dim b As Range = If(Cell2 Is Nothing, a, DirectCast(Cell2, Range))
                Return New Range(_sheet, Math.Min(a.FirstRow, b.FirstRow), Math.Min(a.FirstColumn, b.FirstColumn),
                                 Math.Max(a.LastRow, b.LastRow), Math.Max(a.LastColumn, b.LastColumn))
            End Get
        End Property
    End Class

    Public Class Range
        Private ReadOnly _sheet As IXLWorksheet
        Friend ReadOnly FirstRow, FirstColumn, LastRow, LastColumn As Integer

        Friend Sub New(sheet As IXLWorksheet, firstRow As Integer, firstColumn As Integer, lastRow As Integer, lastColumn As Integer)
            _sheet = sheet
            Me.FirstRow = firstRow
            Me.FirstColumn = firstColumn
            Me.LastRow = lastRow
            Me.LastColumn = lastColumn
        End Sub

        Private ReadOnly Property Cells As IXLRange
            Get
                Return _sheet.Range(FirstRow, FirstColumn, LastRow, LastColumn)
            End Get
        End Property

        ' Cells(row, column), counted from this range's top-left cell. Setting it writes the
        ' cell's value.
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Dim row As Integer = FirstRow + CInt(RowIndex) - 1
                Dim column As Integer = FirstColumn + CInt(ColumnIndex) - 1
                Return New Range(_sheet, row, column, row, column)
            End Get
            Set(value As Object)
                _sheet.Cell(FirstRow + CInt(RowIndex) - 1, FirstColumn + CInt(ColumnIndex) - 1).Value = value
            End Set
        End Property

        ' A two-dimensional array fills the range from its top-left cell; a single value fills
        ' every cell.
        Public WriteOnly Property Value2 As Object
            Set(value As Object)
                Dim values As Array = TryCast(value, Array)
                If values Is Nothing OrElse values.Rank <> 2 Then
                    Cells.Value = value
                    Return
                End If

                Dim rows As Integer = Math.Min(values.GetLength(0), LastRow - FirstRow + 1)
                Dim columns As Integer = Math.Min(values.GetLength(1), LastColumn - FirstColumn + 1)
                For r As Integer = 0 To rows - 1
                    For c As Integer = 0 To columns - 1
                        _sheet.Cell(FirstRow + r, FirstColumn + c).Value = values.GetValue(values.GetLowerBound(0) + r, values.GetLowerBound(1) + c)
                    Next
                Next
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Cells.Style.Font)
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Cells.Style.Fill)
            End Get
        End Property

        Public WriteOnly Property HorizontalAlignment As Object
            Set(value As Object)
                ' Only centring is applied here, and any other alignment value is silently
                ' ignored, whereas Excel applies whichever alignment it is given.
                If CInt(value) = XlHAlign.xlHAlignCenter Then Cells.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
            End Set
        End Property

        Public Function Merge() As Object
            Cells.Merge()
            Return Nothing
        End Function

        ' Widens the used columns of this range to fit their contents.
        Public Function AutoFit() As Object
            Dim lastUsed As IXLColumn = _sheet.LastColumnUsed()
            If lastUsed Is Nothing Then Return True
            _sheet.Columns(FirstColumn, Math.Min(LastColumn, lastUsed.ColumnNumber())).AdjustToContents()
            Return True
        End Function
    End Class

    ' Colours are OLE colours, as ColorTranslator.ToOle gives them.
    Public Class Font
        Private ReadOnly _font As IXLFont

        Friend Sub New(font As IXLFont)
            _font = font
        End Sub

        Public WriteOnly Property Bold As Object
            Set(value As Object)
                _font.Bold = CBool(value)
            End Set
        End Property

        Public WriteOnly Property Size As Object
            Set(value As Object)
                _font.FontSize = CDbl(value)
            End Set
        End Property

        Public WriteOnly Property Color As Object
            Set(value As Object)
                _font.FontColor = XLColor.FromColor(ColorTranslator.FromOle(CInt(value)))
            End Set
        End Property
    End Class

    Public Class Interior
        Private ReadOnly _fill As IXLFill

        Friend Sub New(fill As IXLFill)
            _fill = fill
        End Sub

        Public WriteOnly Property Color As Object
            Set(value As Object)
                _fill.BackgroundColor = XLColor.FromColor(ColorTranslator.FromOle(CInt(value)))
            End Set
        End Property
    End Class

End Namespace
