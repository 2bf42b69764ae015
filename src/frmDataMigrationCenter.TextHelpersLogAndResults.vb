' Turns raw values from SQL readers and imported sheets into trimmed strings, whitespace-free
' lookup keys, decimals and booleans, and separates digit-only barcodes from short item codes. The
' message builders pick their text from which source program is selected, and the import
' sub-category name is taken from the first non-empty of the program name, source database and
' notes. AppendLog writes each timestamped line to the on-screen log, then to a daily file under
' MigrationLogs beside the executable, then pumps the message loop so the form repaints during
' long runs. The nested classes at the end hold results and counters only and contain no logic.
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports ClosedXML.Excel

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any exception while reading the column, such as a column name absent from the result set, is
    ''' swallowed and returns "", the same as DBNull, so callers cannot tell a missing column from
    ''' an empty value.
    ''' </summary>
    Private Function GetReaderText(reader As SqlDataReader, columnName As String) As String
        If reader Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) Then
            Return ""
        End If

        Try
            Dim value As Object = reader(columnName)
            Return NormalizeCode(value)
        Catch
            Return ""
        End Try
    End Function

    Private Function NormalizeCode(value As Object) As String
        ' Nothing and DBNull both become ""; other values go through ToString, so numbers and
        ' dates are formatted with the current culture.
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Removes all whitespace, including inner spaces, and upper-cases with the invariant culture,
    ''' so " ab c1 " becomes "ABC1" and keys match regardless of spacing or case.
    ''' </summary>
    Private Function NormalizeLookupKey(value As String) As String
        Dim input As String = If(value, "").Trim()
        If input = "" Then Return ""

        Dim sb As New StringBuilder(input.Length)
        For Each ch As Char In input
            If Char.IsWhiteSpace(ch) Then Continue For
            sb.Append(Char.ToUpperInvariant(ch))
        Next

        Return sb.ToString()
    End Function

    Private Function ParseFlexibleDecimal(text As String, defaultValue As Decimal) As Decimal
        Dim raw As String = If(text, "").Trim()
        If raw = "" Then Return defaultValue

        Dim parsed As Decimal
        ' The current culture is tried first, then the invariant one, and NumberStyles.Any allows
        ' thousands separators and currency symbols. On a dot-decimal culture "1,5" already parses
        ' on the first attempt as 15, so the invariant fallback only matters for text the current
        ' culture rejects.
        If Decimal.TryParse(raw, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then
            Return parsed
        End If
        If Decimal.TryParse(raw, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then
            Return parsed
        End If

        Return defaultValue
    End Function

    Private Function ParseFlexibleBoolean(text As String, defaultValue As Boolean) As Boolean
        Dim raw As String = (If(text, "")).Trim().ToLowerInvariant()
        If raw = "" Then Return defaultValue

        Select Case raw
            ' Matching happens after invariant lower-casing, which leaves the Arabic words
            ' unchanged. Unlisted text falls through to an invariant numeric parse, so "2.5" gives
            ' True, "0.00" gives False, and anything unparsable gives defaultValue.
            Case "1", "-1", "true", "yes", "y", "t", "active", "enabled", "on", "نعم", "صح"
                Return True
            Case "0", "false", "no", "n", "f", "inactive", "disabled", "off", "لا", "خطأ"
                Return False
            Case Else
                Dim parsed As Decimal
                If Decimal.TryParse(raw, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then
                    Return parsed <> 0D
                End If
                Return defaultValue
        End Select
    End Function

    Private Function CleanImportedBarcode(value As String, maxLength As Integer) As String
        Dim raw As String = (If(value, "")).Trim()
        ' Keeps only trimmed strings of at least 6 ASCII digits. A maxLength of 0 or less disables
        ' the upper bound. Any failure returns "" rather than a partly cleaned value: "12345" and
        ' "12A456" both give "".
        If raw.Length < 6 OrElse (maxLength > 0 AndAlso raw.Length > maxLength) Then Return ""
        For Each ch As Char In raw
            If ch < "0"c OrElse ch > "9"c Then Return ""
        Next
        Return raw
    End Function

    ''' <summary>
    ''' Returns the first trimmed non-empty value that is not barcode-like. For example ("12345678",
    ''' " A1 ") gives "A1". If every value is empty or barcode-like, the result is "".
    ''' </summary>
    Private Function PickImportedShortCode(ParamArray values() As String) As String
        If values Is Nothing Then Return ""

        For Each value In values
            Dim candidate As String = (If(value, "")).Trim()
            If candidate <> "" AndAlso Not LooksLikeBarcode(candidate) Then
                Return candidate
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' The threshold is 8 digits, not the 6 used by CleanImportedBarcode. A 7-digit code is
    ''' therefore accepted as a barcode there but still counts as a short code here.
    ''' </summary>
    Private Function LooksLikeBarcode(code As String) As Boolean
        If code Is Nothing OrElse code.Length < 8 Then Return False
        For Each ch As Char In code
            If ch < "0"c OrElse ch > "9"c Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns the trimmed value, so callers never receive surrounding spaces; a Nothing array or
    ''' all-blank values yield "".
    ''' </summary>
    Private Function FirstNonEmpty(ParamArray values() As String) As String
        If values Is Nothing Then Return ""

        For Each value In values
            Dim candidate As String = (If(value, "")).Trim()
            If candidate <> "" Then Return candidate
        Next

        Return ""
    End Function

    ''' <summary>
    ''' IsRxSelected is checked before IsProgram2Selected, so the RX text wins if both are true.
    ''' </summary>
    Private Function GetProductEligibilitySummaryText() As String
        If IsRxSelected Then
            Return "الشرط المطبق: كل أصناف شيت RX اللي ليها اسم؛ الصنف من غير SKU أو بكود متكرر بياخد كود RX-رقم السطر."
        End If

        If IsProgram2Selected Then
            Return "الشرط المطبق: في البرنامج 2 يتم جلب كل الأصناف من جدول Products حتى لو لم يكن لها رصيد، بشرط وجود كود واسم وألا تكون محذوفة."
        End If

        Return "الشرط المطبق: الصنف يجب أن يكون له اسم في جدول cat_n."
    End Function

    Private Function GetNoEligibleProductsLogMessage() As String
        If IsProgram2Selected Then
            Return "لم يتم العثور على أصناف صالحة في جدول Products بعد استبعاد السجلات المحذوفة أو التي بدون كود أو اسم."
        End If

        Return "لم يتم العثور على أي صنف مطابق لهذا الشرط."
    End Function

    Private Function GetNoEligibleProductsDialogMessage() As String
        If IsProgram2Selected Then
            Return "لا توجد أصناف صالحة في جدول Products ليتم تحويلها."
        End If

        Return "لا توجد أصناف لها أسماء في cat_n ليتم تحويلها."
    End Function

    ''' <summary>
    ''' The count is formatted with invariant N0, so 1234 appears as "1,234" whatever the user's
    ''' culture.
    ''' </summary>
    Private Function BuildProductImportConfirmationMessage(productCount As Integer) As String
        Dim filterText As String = If(
            IsProgram2Selected,
            "سيتم جلب كل الأصناف من Products حتى لو لم يكن لها رصيد، بينما حركات الرصيد الافتتاحي ستقتصر على الأصناف ذات الكمية الفعلية.",
            "لن يتم جلب أي صنف ليس له اسم في cat_n."
        )

        Return "سيتم تحويل " & productCount.ToString("N0", CultureInfo.InvariantCulture) & " صنف." & vbCrLf &
               filterText & vbCrLf & vbCrLf &
               "هل تريد المتابعة؟"
    End Function

    ''' <summary>
    ''' When all three sources are blank, the fixed Arabic default name is used so the sub-category
    ''' is never empty.
    ''' </summary>
    Private Function GetImportSubCategoryName() As String
        Dim selectedName As String = FirstNonEmpty(
            GetSelectedProgramName(),
            txtSourceDatabase.Text,
            txtSourceNotes.Text
        )

        If selectedName = "" Then Return "عام"
        Return selectedName
    End Function

    ''' <summary>
    ''' The first checked radio button in order 1 to 4 wins. With none checked, "" lets
    ''' GetImportSubCategoryName fall through to the next source.
    ''' </summary>
    Private Function GetSelectedProgramName() As String
        If rdoProgram1.Checked Then Return txtProgram1Name.Text.Trim()
        If rdoProgram2.Checked Then Return txtProgram2Name.Text.Trim()
        If rdoProgram3.Checked Then Return txtProgram3Name.Text.Trim()
        If rdoProgram4.Checked Then Return txtProgram4Name.Text.Trim()
        Return ""
    End Function

    ''' <summary>
    ''' Empty or blank values show as "-" so preview cells are never visually empty.
    ''' </summary>
    Private Function SafePreviewText(value As String) As String
        Dim text As String = (If(value, "")).Trim()
        If text = "" Then Return "-"
        Return text
    End Function

    Private Function ToArabicYesNo(value As Boolean) As String
        Return If(value, "نعم", "لا")
    End Function

    ''' <summary>
    ''' Tries invariant first, then current culture, the reverse of ParseFlexibleDecimal. Since only
    ''' success matters here, the order does not change the result.
    ''' </summary>
    Private Function IsNumericLike(value As String) As Boolean
        If String.IsNullOrWhiteSpace(value) Then Return False
        Dim parsed As Decimal
        Return Decimal.TryParse(value.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, parsed) OrElse
               Decimal.TryParse(value.Trim(), NumberStyles.Any, CultureInfo.CurrentCulture, parsed)
    End Function

    Private Sub AppendLog(message As String, Optional clearBefore As Boolean = False)
        If txtExecutionLog Is Nothing Then Return
        If clearBefore Then txtExecutionLog.Clear()

        ' An empty message writes an empty line without a timestamp, acting as a separator. The
        ' newline is added only when the box already has text, so the log never starts with a
        ' blank line.
        Dim line As String = If(message = "", "", DateTime.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture) & "  " & message)
        If txtExecutionLog.TextLength > 0 Then
            txtExecutionLog.AppendText(Environment.NewLine)
        End If
        txtExecutionLog.AppendText(line)
        ' Moving the caret to the end before ScrollToCaret keeps the newest line visible.
        txtExecutionLog.SelectionStart = txtExecutionLog.TextLength
        txtExecutionLog.ScrollToCaret()

        ' --- كتابة نفس السطر إلى ملف لوج دائم على القرص، حتى ما نخسرش سجل الترحيل لو شاشة الاتصال قفلت أو فصلت. ---
        WriteMigrationLogFile(line)

        ' DoEvents lets the form repaint between log lines during long synchronous work, and any
        ' pending user input is processed at this point as well.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Each call opens, appends and closes the file named by the local date, so lines logged after
    ''' midnight go to the next day's file. Any I/O error is swallowed, so logging never stops the
    ''' migration.
    ''' </summary>
    Private Sub WriteMigrationLogFile(line As String)
        Try
            Dim logDir As String = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "MigrationLogs")
            Directory.CreateDirectory(logDir)
            ' ملف يومي واحد، والسطر يحط له الوقت بالفعل، فأي عملية متأخرة أو فشلت تبان بالترتيب.
            Dim logPath As String = Path.Combine(logDir, "migration_" & DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & ".log")
            File.AppendAllText(logPath, line & Environment.NewLine, Encoding.UTF8)
        Catch
            ' فشل كتابة اللوج لا يوقف عملية الترحيل نفسها.
        End Try
    End Sub

    ''' <summary>
    ''' Plain holder pairing a source row with a stock quantity and two flags.
    ''' </summary>
    Private NotInheritable Class RxItem
        Public Row As SourceProductMigrationRow
        Public StockLarge As Decimal
        Public HasExpiry As Boolean
        Public EstimatedCost As Boolean
    End Class

    Private Class GeniusNamesFileResult
        ''' <summary>
        ''' Codes are compared ignoring case, so two codes that differ only by letter case collide
        ''' as one key.
        ''' </summary>
        Public Property Names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Property RowCount As Integer
        Public Property DuplicateCodes As Integer
        Public Property EmptyNames As Integer
        Public Property ArabicLetterRatio As Double
    End Class

    Private Class GeniusNamesSaveResult
        Public Property TableCreated As Boolean
        Public Property DeletedRows As Integer
        Public Property InsertedRows As Integer
    End Class

    Private Class GeniusBarcodesSource
        ''' <summary>
        ''' Both sets ignore case when detecting duplicates. The meaning of the four Entries tuple
        ''' fields is set by the code that fills them.
        ''' </summary>
        Public Property ItemKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Property Entries As New List(Of Tuple(Of String, String, Date?, Integer))()
        Public Property RawBarcodes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Property JunkCount As Integer
    End Class

    ''' <summary>
    ''' Counters only; nothing here computes or checks them.
    ''' </summary>
    Private Class GeniusBarcodesSummary
        Public Property ProductsTotal As Integer
        Public Property ScopeItems As Integer
        Public Property RowsToAdd As Integer
        Public Property RowsToDelete As Integer
        Public Property CardsToChange As Integer
        Public Property ItemsWithoutBarcode As Integer
        Public Property ManualKept As Integer
        Public Property LostToNewerItem As Integer
        Public Property BlockedByNewItems As Integer
        Public Property ShortCodesToClear As Integer
    End Class

    Private Class GeniusBarcodesApplyResult
        Public Property Added As Integer
        Public Property Deleted As Integer
        Public Property CardsChanged As Integer
        Public Property ShortCodesCleared As Integer
        ''' <summary>
        ''' The backup table names start as "" rather than Nothing, so readers can test them against
        ''' "" without a null check.
        ''' </summary>
        Public Property BackupCardTable As String = ""
        Public Property BackupListTable As String = ""
    End Class

End Class
