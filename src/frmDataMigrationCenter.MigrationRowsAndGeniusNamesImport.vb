' Declares plain row-holder classes for supplier, warehouse, opening-stock and company-profile
' source data, and adds an opening balance type to the customer balance row. It also handles the
' button that imports product names into a cat_n table in the source database. The handler picks
' an English file and an Arabic file and reads both on the thread pool. It then offers to swap
' them if the language check disagrees, merges them, counts the existing rows and asks for
' confirmation. Finally it saves with progress messages routed back to the log.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net.Http
Imports System.Net.Mail
Imports System.Text
Imports System.Xml
Imports ClosedXML.Excel
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo
Imports Newtonsoft.Json

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    Partial Private NotInheritable Class SourceCustomerCurrentBalanceRow
        ''' <summary>
        ''' Backing field for OpeningBalanceType; the property stores whatever string it is given,
        ''' Nothing included, with no validation.
        ''' </summary>
        Private _OpeningBalanceType As String

        Public Property OpeningBalanceType As String
            Get
                Return _OpeningBalanceType
            End Get
            Set(value As String)
                _OpeningBalanceType = value
            End Set
        End Property
    End Class

#Region "Source Reading - Supplier Migration"

    ''' <summary>
    ''' String properties start as empty strings rather than Nothing, so callers can concatenate or
    ''' trim them unchecked; OpeningBalance defaults to zero.
    ''' </summary>
    Private NotInheritable Class SourceSupplierMigrationRow
        Public Property SupplierCode As String = ""
        Public Property SupplierName As String = ""
        Public Property ContactNo As String = ""
        Public Property Address As String = ""
        Public Property Remarks As String = ""
        Public Property OpeningBalance As Decimal
        Public Property OpeningBalanceType As String = ""
    End Class

#End Region

#Region "Source Reading - Warehouse Migration"

    Private NotInheritable Class SourceWarehouseMigrationRow
        Public Property WarehouseName As String = ""
    End Class

    ''' <summary>
    ''' ExpiryDate is nullable so a row without an expiry stays distinct from a real date, while
    ''' MovementDate defaults to Date.MinValue if never set.
    ''' </summary>
    Private NotInheritable Class SourceOpeningStockMigrationRow
        Public Property ProductCode As String = ""
        Public Property WarehouseName As String = ""
        Public Property Qty As Decimal
        Public Property ExpiryDate As Date?
        Public Property MovementDate As Date
    End Class

#End Region

#Region "Source Reading - Company Profile Migration"

    Private NotInheritable Class SourceCompanyProfileRow
        Public Property CompanyName As String = ""
        Public Property Address As String = ""
        Public Property ContactNo As String = ""
        Public Property EmailID As String = ""
        Public Property TIN As String = ""
        Public Property STNo As String = ""
        Public Property CIN As String = ""
        ''' <summary>
        ''' Each instance gets its own list, so readers can add phones without a null check.
        ''' </summary>
        Public Property ContactPhones As New List(Of String)
    End Class

#End Region

    Private Async Sub btnImportGeniusNames_Click(sender As Object, e As EventArgs) Handles btnImportGeniusNames.Click
        ' The import applies only when program 1 is the selected source; otherwise it exits after
        ' an information box.
        If Not IsProgram1Selected Then
            MessageBox.Show("الزرار ده للبرنامج 1 بس.", "أسماء الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If Not ValidateSourceInputs() Then Return

        ' An empty path ends the handler silently, before any state changes.
        Dim englishFile As String = GeniusNamesPickFile("اختار ملف أسماء الأصناف الإنجليزي (كود + اسم إنجليزي)")
        If englishFile = "" Then Return
        Dim arabicFile As String = GeniusNamesPickFile("اختار ملف أسماء الأصناف العربي (كود + اسم عربي)")
        If arabicFile = "" Then Return

        ' Paths are compared case-insensitively, so the same file picked with different casing is
        ' still rejected.
        If String.Equals(englishFile, arabicFile, StringComparison.OrdinalIgnoreCase) Then
            MessageBox.Show("اخترت نفس الملف مرتين. لازم ملف إنجليزي وملف عربي.", "أسماء الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Built on the UI thread so the background lambdas below capture a plain string instead of
        ' reading controls.
        Dim connectionString As String = BuildSourceConnectionString()
        ' Disabling the button blocks a second click while the awaits below yield to the message
        ' loop; Finally re-enables it on every exit path.
        btnImportGeniusNames.Enabled = False
        UseWaitCursor = True
        Try
            AppendLog("استيراد أسماء الأصناف إلى cat_n...", True)
            AppendLog("الملف الإنجليزي: " & englishFile, False)
            AppendLog("الملف العربي: " & arabicFile, False)

            ' The two reads run one after the other, each off the UI thread.
            Dim englishResult As GeniusNamesFileResult = Await Task.Run(Function() GeniusNamesReadFile(englishFile))
            Dim arabicResult As GeniusNamesFileResult = Await Task.Run(Function() GeniusNamesReadFile(arabicFile))
            GeniusNamesLogFile("الإنجليزي", englishResult)
            GeniusNamesLogFile("العربي", arabicResult)

            ' Both files must yield names; if both are empty the message names the English file,
            ' since it is tested first.
            If englishResult.Names.Count = 0 OrElse arabicResult.Names.Count = 0 Then
                MessageBox.Show("مفيش أصناف اتقرت من " & If(englishResult.Names.Count = 0, "الملف الإنجليزي", "الملف العربي") & "." & vbCrLf & "لازم يكون ملف XML متصدّر من تقرير الأصناف وفيه حقل itm_code وحقل اسم الصنف.", "أسماء الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Swap check, e.g. an English-file ratio of 0.8 against 0.1 for the Arabic file
            ' triggers the prompt. Yes swaps the results, No keeps them, and Cancel returns.
            If englishResult.ArabicLetterRatio > arabicResult.ArabicLetterRatio Then
                Dim answer As DialogResult = MessageBox.Show("الملف اللي اخترته إنجليزي فيه حروف عربي أكتر من الملف العربي." & vbCrLf & "شكلك بدّلت الملفين. أبدّلهم؟" & vbCrLf & vbCrLf & "نعم = أبدّلهم    لا = أكمل زي ما هم    إلغاء = وقف", "أسماء الأصناف", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If answer = DialogResult.Cancel Then Return
                If answer = DialogResult.Yes Then
                    Dim swap As GeniusNamesFileResult = englishResult
                    englishResult = arabicResult
                    arabicResult = swap
                    AppendLog("تم تبديل الملفين: العربي بقى إنجليزي والعكس.", False)
                End If
            End If

            Dim merged = GeniusNamesMerge(englishResult, arabicResult)
            Dim arabicNames = arabicResult.Names
            Dim englishNames = englishResult.Names
            ' Codes present in only one file, e.g. English {A,B,C} and Arabic {B,C,D} give
            ' onlyEnglish = 1 and onlyArabic = 1.
            Dim onlyEnglish As Integer = englishNames.Keys.AsEnumerable().Count(Function(code) Not arabicNames.ContainsKey(code))
            Dim onlyArabic As Integer = arabicNames.Keys.AsEnumerable().Count(Function(code) Not englishNames.ContainsKey(code))

            AppendLog("الإجمالي بعد الدمج: " & merged.Count.ToString("N0", CultureInfo.InvariantCulture) & " صنف (في الإنجليزي بس: " & onlyEnglish.ToString("N0", CultureInfo.InvariantCulture) & "، في العربي بس: " & onlyArabic.ToString("N0", CultureInfo.InvariantCulture) & ").", False)

            ' A negative count signals the table is missing, which the summary below reports as a
            ' new table.
            Dim existingRows As Integer = Await Task.Run(Function() GeniusNamesCountRows(connectionString))

            Dim summary As New StringBuilder()
            summary.AppendLine("هيتحفظ " & merged.Count.ToString("N0", CultureInfo.InvariantCulture) & " صنف في جدول cat_n في قاعدة المصدر (" & txtSourceDatabase.Text.Trim() & ").")
            If onlyEnglish > 0 OrElse onlyArabic > 0 Then
                summary.AppendLine("أصناف في ملف واحد بس: " & (onlyEnglish + onlyArabic).ToString("N0", CultureInfo.InvariantCulture) & " (هتاخد الاسم الموجود في الاتنين).")
            End If
            If existingRows < 0 Then
                summary.AppendLine("الجدول مش موجود، وهيتعمل جديد.")
            Else
                summary.AppendLine("الجدول موجود وفيه " & existingRows.ToString("N0", CultureInfo.InvariantCulture) & " سطر، وهيتمسح محتواه ويتملى من الملفين.")
            End If
            summary.AppendLine()
            summary.Append("نكمل؟")

            ' Any answer other than Yes, including closing the box, cancels before anything is
            ' written.
            If MessageBox.Show(summary.ToString(), "أسماء الأصناف", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                AppendLog("تم الإلغاء قبل الحفظ.", False)
                Return
            End If

            ' Progress is created on the UI thread, so reports made from GeniusNamesSave on the
            ' worker thread are posted back there and AppendLog can touch the form.
            Dim progress As New Progress(Of String)(Sub(message) AppendLog(message, False))
            Dim saveResult As GeniusNamesSaveResult = Await Task.Run(Function() GeniusNamesSave(connectionString, merged, progress))

            ' Logs either table creation or the number of deleted old rows, followed by the
            ' inserted count.
            AppendLog(If(saveResult.TableCreated, "تم إنشاء الجدول cat_n. ", "اتمسح " & saveResult.DeletedRows.ToString("N0", CultureInfo.InvariantCulture) & " سطر قديم. ") & "اتحفظ " & saveResult.InsertedRows.ToString("N0", CultureInfo.InvariantCulture) & " صنف.", False)
            lblStatusValue.Text = "تم استيراد أسماء الأصناف"
            MessageBox.Show("تم حفظ " & saveResult.InsertedRows.ToString("N0", CultureInfo.InvariantCulture) & " اسم صنف في cat_n." & vbCrLf & "دوس ""تحميل الجداول"" تاني قبل المعاينة.", "أسماء الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            lblStatusValue.Text = "فشل استيراد الأسماء"
            AppendLog("فشل استيراد أسماء الأصناف: " & ex.Message, False)
            MessageBox.Show(ex.Message, "أسماء الأصناف", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            UseWaitCursor = False
            btnImportGeniusNames.Enabled = True
        End Try
    End Sub

End Class
