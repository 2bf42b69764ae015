' Helper classes for a docking form: they fetch remote catalog pages, show a grid row's details,
' read and write a shared catalog store, and export search results to an Excel workbook. Each
' worker class keeps its inputs in public fields, so callers set those fields and then call its
' one method. Every store method opens AumetCatalogStore.OpenShared(path, 20) for a single
' operation and disposes it right after. The exporter pages through Browse in steps of 100 and
' writes one sheet row per record. It builds the workbook in a temporary file before moving it
' onto the target path.
Imports System.ComponentModel
Imports System.IO
Imports ClosedXML.Excel
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class frmNewItemsAndPrices
    Inherits DockContent

    Partial Friend NotInheritable Class acc

        ''' <summary>
        ''' Passes s and pg straight to jqk.Fetch. On an unauthorized error it calls
        ''' jqm.jqf.RefreshCodnaLink(False) and throws if that returns False. Otherwise it rebuilds
        ''' jqk from jqm.jqb and repeats the same call exactly once, so a second unauthorized error
        ''' propagates.
        ''' </summary>
        Friend Async Function FetchPageAsync(s As String, pg As Integer) As Task(Of JObject)
            Dim ex As String = Nothing
            Try
                ' Only FenvizoUnauthorizedException leads to renewal and one retry; any other
                ' exception propagates. The extra two arguments are sent only for the "offers"
                ' mode, and empty strings otherwise.
                Return Await jqk.Fetch(jqm.jqc, s, pg, If(jqm.jqc = "offers", jqm.jqd, ""), If(jqm.jqc = "offers", jqm.jqe, ""), jql)
            Catch gate As FenvizoUnauthorizedException
                ' Only the message is kept here because Visual Basic does not allow Await inside a
                ' Catch block, so the refresh and retry run after End Try.
                ex = gate.Message
            End Try
            If Not Await jqm.jqf.RefreshCodnaLink(False) Then Throw New InvalidOperationException($"{ex} جدّد الاشتراك: واتساب 01000000000.")
            ' The read runs on the thread pool. Assigning the result to jqk means later calls also
            ' use the renewed instance.
            jqk = Await Task.Run(Function() FenvizoCatalogAccess.Read(jqm.jqb))
            Return Await jqk.Fetch(jqm.jqc, s, pg, If(jqm.jqc = "offers", jqm.jqd, ""), If(jqm.jqc = "offers", jqm.jqe, ""), jql)
        End Function
    End Class

    ''' <summary>
    ''' Opens a dialog for a clicked grid cell. Grid, Table and OwnerForm must be set first. The
    ''' copy constructor takes only Grid and Table from another instance.
    ''' </summary>
    Friend NotInheritable Class CellDetailsViewer
        Public Grid As DataGridView
        Public Table As DataTable
        Public OwnerForm As frmNewItemsAndPrices

        Public Sub New(other As CellDetailsViewer)
            If other IsNot Nothing Then
                Grid = other.Grid
                Table = other.Table
            End If
        End Sub

        Friend Sub ShowCellDetails(sender As Object, e As DataGridViewCellEventArgs)
            ' Header-row clicks arrive with RowIndex -1 and are ignored, as are rows with no
            ' DataRowView behind them.
            If e.RowIndex < 0 Then Exit Sub
            Dim rowView = TryCast(Grid.Rows(e.RowIndex).DataBoundItem, DataRowView)
            If rowView Is Nothing Then Exit Sub
            ' العمود "صورة" يفتح صورة الصنف، وأي عمود آخر بيفتح كل البيانات المتاحة من الباك.
            If e.ColumnIndex >= 0 AndAlso Grid.Columns(e.ColumnIndex).DataPropertyName = "صورة" Then
                Dim imageUri As Uri = Nothing
                ' Only absolute https addresses open a viewer. Convert.ToString turns DBNull into
                ' an empty string, which fails TryCreate, so the handler just exits.
                If Uri.TryCreate(Convert.ToString(rowView.Row("صورة")), UriKind.Absolute, imageUri) AndAlso imageUri.Scheme = "https" Then
                    Using imageForm As New Form With {
                        .Text = "صورة الصنف",
                        .Size = New Size(650, 650),
                        .StartPosition = FormStartPosition.CenterParent
                    }
                        Dim pictureBox As New PictureBox With {
                            .Dock = DockStyle.Fill,
                            .SizeMode = PictureBoxSizeMode.Zoom
                        }
                        imageForm.Controls.Add(pictureBox)
                        ' Loading is asynchronous, so the dialog appears at once. A failed load
                        ' only changes the title and leaves the picture empty.
                        AddHandler pictureBox.LoadCompleted, Sub(imageSender As Object, imageArgs As AsyncCompletedEventArgs)
                                                                 If imageArgs.Error IsNot Nothing Then imageForm.Text = "تعذر تحميل صورة الصنف"
                                                             End Sub
                        pictureBox.LoadAsync(imageUri.AbsoluteUri)
                        ' ShowDialog blocks until the window closes, and then Using disposes the
                        ' form together with its picture box.
                        imageForm.ShowDialog(OwnerForm)
                    End Using
                End If
                Exit Sub
            End If
            Dim detailsForm As New Form With {
                .Text = "كل البيانات المتاحة من أوميت",
                .Size = New Size(900, 650),
                .StartPosition = FormStartPosition.CenterParent
            }
            Dim detailsBox As New TextBox With {
                .Dock = DockStyle.Fill,
                .Multiline = True,
                .ReadOnly = True,
                .ScrollBars = ScrollBars.Both,
                .WordWrap = False
            }
            ' Lists every column of Table, not only the visible ones, as "name: value" separated
            ' by blank lines. DBNull values show as empty.
            For Each column As DataColumn In Table.Columns
                detailsBox.AppendText($"{column.ColumnName}: {Convert.ToString(rowView.Row(column))}{Environment.NewLine}{Environment.NewLine}")
            Next
            detailsForm.Controls.Add(detailsBox)
            Using detailsForm
                detailsForm.ShowDialog(OwnerForm)
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' ResultKind 0 selects product rows laid out from the table's columns. Any other value selects
    ''' an ID-and-time layout. Scope and Filter go unchanged to Browse.
    ''' </summary>
    Friend NotInheritable Class AumetExportOptions
        Public DatabasePath As String
        Public ResultKind As Integer
        Public Scope As Integer
        Public Filter As String

        Public Sub New(other As AumetExportOptions)
            If other IsNot Nothing Then
                DatabasePath = other.DatabasePath
                ResultKind = other.ResultKind
                Scope = other.Scope
                Filter = other.Filter
            End If
        End Sub
    End Class

    Friend NotInheritable Class AumetExcelExporter
        Public Table As DataTable
        Public FilePath As String
        Public Options As AumetExportOptions

        Public Sub New(other As AumetExcelExporter)
            If other IsNot Nothing Then
                Table = other.Table
                FilePath = other.FilePath
            End If
        End Sub

        Friend Sub Export()
            Using catalog As AumetCatalogStore = AumetCatalogStore.OpenShared(Options.DatabasePath, 20)
                Using workbook As New XLWorkbook()
                    Dim worksheet As IXLWorksheet = workbook.Worksheets.Add("Aumet")
                    Dim headers As New List(Of String)
                    ' With ResultKind 0, headers are Table's columns in order, skipping names that
                    ' start with "API.". The JSON header is added last in both layouts.
                    If Options.ResultKind = 0 Then
                        For Each column As DataColumn In Table.Columns
                            If Not column.ColumnName.StartsWith("API.") Then headers.Add(column.ColumnName)
                        Next
                    Else
                        headers.AddRange(New String() {"ID", "وقت الرصد"})
                    End If
                    headers.Add("كل البيانات JSON (أجزاء متتابعة)")
                    For headerIndex As Integer = 0 To headers.Count - 1
                        worksheet.Cell(1, headerIndex + 1).SetValue(headers(headerIndex))
                    Next
                    Dim pageNo As Integer = 0
                    ' pageNo is used as a record offset that grows by 100 per page. rowNo starts
                    ' at 2, below the header row.
                    Dim rowNo As Integer = 2
                    Do
                        Dim page As JObject = catalog.Browse(Options.Scope, Options.ResultKind, Options.Filter, pageNo)
                        For Each record As JToken In CType(page("records"), JArray)
                            ' 1048576 is the worksheet row limit. Nothing is saved when this
                            ' throws, because saving happens only after the loop.
                            If rowNo > 1048576 Then Throw New InvalidOperationException("النتائج تتجاوز سعة ورقة Excel؛ ضيق البحث.")
                            Dim product As JToken = record("data")
                            Dim productId As String = CStr(record("id"))
                            If Options.ResultKind = 0 Then
                                ' Table serves as scratch space. It is cleared, given one row (id,
                                ' name, manufacturer) and filled by FillAumetProduct, so Rows(0)
                                ' always holds the current record. Its first three columns must
                                ' accept those values in that order.
                                Table.Clear()
                                Table.LoadDataRow(New Object() {productId, ProductText(product, "label.name"), ProductText(product, "manufacturer_name")}, True)
                                FillAumetProduct(Table, productId, product, TryCast(record("priceOffer"), JObject))
                                ' The bound headers.Count - 2 skips the JSON header. Decimal
                                ' values are written as numbers, DBNull cells stay blank and
                                ' everything else is written as text.
                                For columnIndex As Integer = 0 To headers.Count - 2
                                    Dim value As Object = Table.Rows(0)(headers(columnIndex))
                                    If TypeOf value Is Decimal Then
                                        worksheet.Cell(rowNo, columnIndex + 1).SetValue(CDec(value))
                                    ElseIf value IsNot DBNull.Value Then
                                        worksheet.Cell(rowNo, columnIndex + 1).SetValue(Convert.ToString(value))
                                    End If
                                Next
                            Else
                                worksheet.Cell(rowNo, 1).SetValue(productId)
                                worksheet.Cell(rowNo, 2).SetValue(CStr(record("observed")))
                            End If
                            ' Compact JSON is cut into 30000-character pieces, below Excel's
                            ' per-cell text limit. For example, 65000 characters give offsets 0,
                            ' 30000 and 60000, which land in columns headers.Count, +1 and +2; the
                            ' last piece holds 5000 characters.
                            Dim json As String = product.ToString(Formatting.None)
                            For offset As Integer = 0 To json.Length - 1 Step 30000
                                worksheet.Cell(rowNo, headers.Count + offset \ 30000).SetValue(json.Substring(offset, Math.Min(30000, json.Length - offset)))
                            Next
                            rowNo += 1
                        Next
                        ' The loop stops only when hasMore is false, even after a page with no
                        ' records.
                        If Not CBool(page("hasMore")) Then Exit Do
                        pageNo += 100
                    Loop
                    worksheet.Row(1).Style.Font.Bold = True
                    worksheet.SheetView.FreezeRows(1)
                    worksheet.Columns(1, headers.Count).Width = 24
                    ' The workbook is saved to a uniquely named file beside the target and then
                    ' replaces or becomes FilePath, so a failed save never leaves a partial file
                    ' there. Finally removes the temporary file if it is still present.
                    Dim tmp As String = FilePath & "." & Guid.NewGuid().ToString("N") & ".tmp"
                    Try
                        workbook.SaveAs(tmp)
                        If File.Exists(FilePath) Then File.Replace(tmp, FilePath, Nothing) Else File.Move(tmp, FilePath)
                    Finally
                        If File.Exists(tmp) Then File.Delete(tmp)
                    End Try
                End Using
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Reads one Browse page at Offset, opening and closing the store around that single call.
    ''' </summary>
    Friend NotInheritable Class AumetPageReader
        Public DatabasePath As String
        Public Scope As Integer
        Public ResultKind As Integer
        Public Filter As String
        Public Offset As Integer

        Public Sub New(other As AumetPageReader)
            If other IsNot Nothing Then
                DatabasePath = other.DatabasePath
                Scope = other.Scope
                ResultKind = other.ResultKind
                Filter = other.Filter
                Offset = other.Offset
            End If
        End Sub

        Friend Function ReadPage() As JObject
            Using catalog As AumetCatalogStore = AumetCatalogStore.OpenShared(DatabasePath, 20)
                Return catalog.Browse(Scope, ResultKind, Filter, Offset)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Forwards ItemId, Page and ToOld to SaveComparedPage and returns its integer array unchanged.
    ''' </summary>
    Friend NotInheritable Class ComparedPageWriter
        Public DatabasePath As String
        Public ItemId As Integer
        Public Page As JObject
        Public ToOld As Boolean

        Public Sub New()
        End Sub

        Friend Function Save() As Integer()
            Using catalog As AumetCatalogStore = AumetCatalogStore.OpenShared(DatabasePath, 20)
                Return catalog.SaveComparedPage(ItemId, Page, ToOld)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Forwards Scope and Distributors to SaveDistributors and returns the integer it gives back.
    ''' </summary>
    Friend NotInheritable Class DistributorWriter
        Public DatabasePath As String
        Public Scope As Integer
        Public Distributors As List(Of AumetDistributorInfo)

        Public Sub New()
        End Sub

        Friend Function Save() As Integer
            Using catalog As AumetCatalogStore = AumetCatalogStore.OpenShared(DatabasePath, 20)
                Return catalog.SaveDistributors(Scope, Distributors)
            End Using
        End Function
    End Class
End Class
