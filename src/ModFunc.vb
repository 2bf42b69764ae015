Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports ClosedXML.Excel

''' <summary>
''' Shared helpers used across screens: the fixed text cipher for stored passwords, the operation
''' log writer, and two Excel exports that pass each cell through SetCellValue.
''' </summary>
Module ModFunc
    ' Passwords in dbo.Registration are stored as Encrypt(password) and compared in SQL with the
    ' same call, so the cipher must give the same text for the same input every time.
    Private Const CipherPassphrase As String = "TorreVel|Registration"

    ''' <summary>
    ''' Builds a fresh AES object whose key and IV both come from one SHA-256 hash of the constant
    ''' passphrase. The 32-byte hash is the 256-bit key, and its first 16 bytes are the IV. Nothing
    ''' varies between calls, so Encrypt and Decrypt always agree and equal input gives equal
    ''' output, which the SQL comparison needs. Each caller disposes the object it gets.
    ''' </summary>
    Private Function CreateCipher() As Aes
        Dim cipher As Aes = Aes.Create()
        Using sha As SHA256 = SHA256.Create()
            Dim material As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(CipherPassphrase))
            cipher.Key = material
            ' The IV must be 16 bytes, AES's block size, so only part of the hash is used.
            cipher.IV = material.Take(16).ToArray()
        End Using
        Return cipher
    End Function

    Public Function Encrypt(ByVal plainText As String) As String
        ' Null is treated as empty text. With the Aes defaults (CBC, PKCS7 padding), output is
        ' padded to whole 16-byte blocks: a 20-byte UTF-8 input becomes 32 bytes, written as 44
        ' Base64 characters.
        Dim data As Byte() = Encoding.UTF8.GetBytes(If(plainText, ""))
        Using cipher As Aes = CreateCipher(), transform As ICryptoTransform = cipher.CreateEncryptor()
            Return Convert.ToBase64String(transform.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    ''' <summary>
    ''' Throws on text that Encrypt did not produce.
    ''' </summary>
    Public Function Decrypt(ByVal cipherText As String) As String
        ' Trim drops spaces or line breaks around stored text. Malformed Base64 throws
        ' FormatException here, and bytes that do not decrypt to valid padding throw from
        ' TransformFinalBlock.
        Dim data As Byte() = Convert.FromBase64String(If(cipherText, "").Trim())
        Using cipher As Aes = CreateCipher(), transform As ICryptoTransform = cipher.CreateDecryptor()
            Return Encoding.UTF8.GetString(transform.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    ''' <summary>
    ''' Writes one row of the program's operation log. Failures reach the caller.
    ''' </summary>
    Public Sub LogFunc(ByVal userId As String, ByVal operation As String)
        ' Opens its own connection from the module-level cs for every entry, so callers need no
        ' open connection.
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' GETDATE stamps the row with the database server's clock, not this machine's.
            Using cmd As New SqlCommand("INSERT INTO dbo.Logs(UserID,[Date],Operation) VALUES (@UserID,GETDATE(),@Operation)", cn)
                ' Only the user id is trimmed; the operation text is stored as given.
                cmd.Parameters.AddWithValue("@UserID", If(userId, "").Trim())
                cmd.Parameters.AddWithValue("@Operation", If(operation, ""))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Saves the grid's visible columns, in display order, and its rows as shown to an .xlsx file
    ''' the user picks.
    ''' </summary>
    Public Sub ExportExcel(ByVal grid As DataGridView)
        If grid Is Nothing Then Return
        Dim owner As Form = grid.FindForm()
        ' The owning form's caption, plus a timestamp, names the default file; a grid on no form
        ' falls back to "Export".
        Dim title As String = If(owner IsNot Nothing, owner.Text, "").Trim()
        Using dialog As New SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx", .DefaultExt = "xlsx",
                                                 .FileName = If(title = "", "Export", title) & " " & Date.Now.ToString("yyyyMMdd_HHmm") & ".xlsx"}
            ' Cancelling the dialog ends the export silently.
            If dialog.ShowDialog(owner) <> DialogResult.OK Then Return
            Try
                ' Hidden columns are left out and the rest are ordered by DisplayIndex, so the
                ' sheet follows the order the user sees after dragging columns. Cells are still
                ' read by each column's Index, its position in the collection.
                Dim columns = grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
                Using book As New XLWorkbook()
                    Dim sheet As IXLWorksheet = book.Worksheets.Add("Sheet1")
                    sheet.RightToLeft = True
                    For c As Integer = 0 To columns.Count - 1
                        sheet.Cell(1, c + 1).Value = columns(c).HeaderText
                    Next
                    ' Row 1 holds the headers, so data starts on row 2. rowNumber advances only
                    ' for written rows, so skipped rows leave no gaps.
                    Dim rowNumber As Integer = 2
                    For Each row As DataGridViewRow In grid.Rows
                        ' Skips the blank new-row placeholder of an editable grid and any row made
                        ' invisible, for example by a filter.
                        If row.IsNewRow OrElse Not row.Visible Then Continue For
                        For c As Integer = 0 To columns.Count - 1
                            SetCellValue(sheet.Cell(rowNumber, c + 1), row.Cells(columns(c).Index).Value, Convert.ToString(row.Cells(columns(c).Index).FormattedValue))
                        Next
                        rowNumber += 1
                    Next
                    ' Bolding and width fitting come after the data, so the widths cover every
                    ' written cell.
                    sheet.Row(1).Style.Font.Bold = True
                    sheet.Columns().AdjustToContents()
                    book.SaveAs(dialog.FileName)
                End Using
                MessageBox.Show(owner, "تم التصدير إلى ملف إكسل بنجاح.", "تصدير", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(owner, "تعذر التصدير: " & ex.Message, "تصدير", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Saves a table to an .xlsx file the user picks: the title in the first row, one row per meta
    ''' line, an empty row, then the table with its column names as the header.
    ''' </summary>
    Public Sub ExportDataTableToExcel(ByVal owner As IWin32Window, ByVal title As String, ByVal fileBaseName As String, ByVal data As DataTable, ByVal metaLines As String())
        ' A null table exports nothing and opens no dialog; a null title or null meta lines are
        ' treated as empty.
        If data Is Nothing Then Return
        Using dialog As New SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx", .DefaultExt = "xlsx",
                                                 .FileName = If(String.IsNullOrWhiteSpace(fileBaseName), "Export", fileBaseName) & "_" & Date.Now.ToString("yyyyMMdd_HHmm") & ".xlsx"}
            If dialog.ShowDialog(owner) <> DialogResult.OK Then Return
            Try
                Using book As New XLWorkbook()
                    Dim sheet As IXLWorksheet = book.Worksheets.Add("Sheet1")
                    sheet.RightToLeft = True
                    sheet.Cell(1, 1).Value = If(title, "")
                    sheet.Cell(1, 1).Style.Font.Bold = True
                    Dim rowNumber As Integer = 2
                    For Each line As String In If(metaLines, New String() {})
                        sheet.Cell(rowNumber, 1).Value = If(line, "")
                        rowNumber += 1
                    Next
                    ' This step leaves one empty row before the header. With two meta lines, the
                    ' title is on row 1 and the meta lines on rows 2 and 3. rowNumber reaches 4
                    ' and becomes 5, so row 4 is blank, the header is row 5, and data starts at
                    ' row 6.
                    rowNumber += 1
                    For c As Integer = 0 To data.Columns.Count - 1
                        sheet.Cell(rowNumber, c + 1).Value = data.Columns(c).ColumnName
                    Next
                    sheet.Row(rowNumber).Style.Font.Bold = True
                    For Each row As DataRow In data.Rows
                        rowNumber += 1
                        For c As Integer = 0 To data.Columns.Count - 1
                            ' Convert.ToString of the raw value serves as the shown text, since a
                            ' DataTable has no display formatting.
                            SetCellValue(sheet.Cell(rowNumber, c + 1), row(c), Convert.ToString(row(c)))
                        Next
                    Next
                    sheet.Columns().AdjustToContents()
                    book.SaveAs(dialog.FileName)
                End Using
                MessageBox.Show(owner, "تم التصدير إلى ملف إكسل بنجاح.", If(title, ""), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(owner, "تعذر التصدير: " & ex.Message, If(title, ""), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    ' Numbers and dates keep their type so the sheet can sum and sort them; everything else is
    ' written as the text shown.
    Private Sub SetCellValue(ByVal cell As IXLCell, ByVal value As Object, ByVal shownText As String)
        ' Null and DBNull both give an empty cell.
        If value Is Nothing OrElse value Is DBNull.Value Then
            cell.Value = ""
        ElseIf TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single OrElse
               TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short Then
            ' All listed numeric kinds become Double. Unlisted types, such as Boolean or Byte,
            ' fall through to the shown text.
            cell.Value = Convert.ToDouble(value)
        ElseIf TypeOf value Is Date Then
            cell.Value = CDate(value)
        Else
            cell.Value = If(shownText, "")
        End If
    End Sub
End Module
