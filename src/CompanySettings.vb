' Loads and stores company-level settings from two places: the Company table in SQL Server and a
' PrintSettings section of an ini file beside the executable. The schema helpers add missing
' Company columns on demand, and each public reader or writer of those columns calls one first, so
' callers need no prior setup. GetCompanySettings reads a Company row into a
' CompanySettingsSnapshot, then lets ini values override the print modes and supply the printer
' names. The Normalize functions clamp integer modes to their allowed ranges, whether the value
' came from the database or from the file.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' Holds one company's settings; the initial values match the column defaults and the fallbacks
''' used when a Company row or ini key is missing. TIN, STNo and CIN have no initializer, so they
''' stay Nothing when no row is read.
''' </summary>
Public Class CompanySettingsSnapshot
    Public Property CompanyId As Integer
    Public Property TIN As String
    Public Property STNo As String
    Public Property CIN As String
    Public Property SalesPrintMode As Integer = 1
    Public Property ReportPrintMode As Integer = 1
    Public Property ElectronicReceiptMode As Integer = 2
    Public Property DefaultCustomerId As Integer
    Public Property SalesPrinterName As String = ""
    Public Property BarcodePrinterName As String = ""
    ''' <summary>
    ''' Filled only from the ini through GetPersistedBarcodeLabelLayoutMode and limited to 0 or 1;
    ''' no database column feeds it.
    ''' </summary>
    Public Property BarcodeLabelLayoutModeValue As Integer = 0
    Public Property ReportPrinterName As String = ""
    Public Property EtaxPrinterName As String = ""
    Public Property ShiftClosePrinterName As String = ""
End Class

Public Module CompanySettingsHelper
    Private Const PrintSettingsSection As String = "PrintSettings"
    ''' <summary>
    ''' Built once from the application base directory, so the ini is found beside the executable
    ''' whatever the current working directory is.
    ''' </summary>
    Private ReadOnly PrintSettingsIniPath As String =
        IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WhatsAppSettings.ini")

    Public Sub EnsureCompanySettingsSchema(connectionString As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Each block checks COL_LENGTH first, so the script can run on every call without
            ' failing once the columns exist. The NOT NULL columns with a DEFAULT fill existing
            ' rows with 1 and 2, while DefaultCustomerID stays nullable so an unset default
            ' customer is stored as NULL.
            Dim sql As String =
                "IF COL_LENGTH('Company', 'SalesPrintMode') IS NULL" & vbLf &
                "BEGIN" & vbLf &
                "    ALTER TABLE Company ADD SalesPrintMode INT NOT NULL CONSTRAINT DF_Company_SalesPrintMode DEFAULT 1;" & vbLf &
                "END;" & vbLf & vbLf &
                "IF COL_LENGTH('Company', 'ElectronicReceiptMode') IS NULL" & vbLf &
                "BEGIN" & vbLf &
                "    ALTER TABLE Company ADD ElectronicReceiptMode INT NOT NULL CONSTRAINT DF_Company_ElectronicReceiptMode DEFAULT 2;" & vbLf &
                "END;" & vbLf & vbLf &
                "IF COL_LENGTH('Company', 'DefaultCustomerID') IS NULL" & vbLf &
                "BEGIN" & vbLf &
                "    ALTER TABLE Company ADD DefaultCustomerID INT NULL;" & vbLf &
                "END;"

            Using cmd As New SqlCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Accepts 0, 1 or 2; anything else becomes 1, e.g. 5 -&gt; 1 and -1 -&gt; 1. Also used for the
    ''' report and barcode print modes.
    ''' </summary>
    Public Function NormalizeSalesPrintMode(value As Integer) As Integer
        If value < 0 OrElse value > 2 Then Return 1
        Return value
    End Function

    ''' <summary>
    ''' Same 0..2 range as the sales mode, but out-of-range values fall back to 2, e.g. 7 -&gt; 2.
    ''' </summary>
    Public Function NormalizeElectronicReceiptMode(value As Integer) As Integer
        If value < 0 OrElse value > 2 Then Return 2
        Return value
    End Function

    ''' <summary>
    ''' Only 0 or 1 are kept; e.g. 3 -&gt; 0.
    ''' </summary>
    Public Function NormalizeBarcodeLabelLayoutMode(value As Integer) As Integer
        If value < 0 OrElse value > 1 Then Return 0
        Return value
    End Function

    ''' <summary>
    ''' Reads the whole file on every call, with no caching. Blank lines and ;-comments are skipped,
    ''' [Section] headers switch the current section, and only key=value lines inside PrintSettings
    ''' (case-insensitive) can match; lines before any header are ignored. The first matching key
    ''' wins, and its value is everything after the first '=', trimmed, so 'SalesPrinter = A=B'
    ''' yields 'A=B'. Returns defaultValue when the file or key is absent.
    ''' </summary>
    Private Function ReadPrintSettingsValue(key As String, Optional defaultValue As String = "") As String
        If Not IO.File.Exists(PrintSettingsIniPath) Then Return defaultValue

        Dim lines As String() = IO.File.ReadAllLines(PrintSettingsIniPath, Text.Encoding.UTF8)
        Dim currentSection As String = ""
        For Each raw As String In lines
            Dim line As String = raw.Trim()
            If line = "" OrElse line.StartsWith(";") Then Continue For

            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                currentSection = line.Substring(1, line.Length - 2).Trim()
                Continue For
            End If

            If Not String.Equals(currentSection, PrintSettingsSection, StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            Dim idx As Integer = line.IndexOf("="c)
            If idx < 0 Then Continue For

            Dim currentKey As String = line.Substring(0, idx).Trim()
            If String.Equals(currentKey, key, StringComparison.OrdinalIgnoreCase) Then
                Return line.Substring(idx + 1).Trim()
            End If
        Next

        Return defaultValue
    End Function

    ''' <summary>
    ''' Val parses the leading number, so ' 2' gives 2 and '1.6' becomes 2 through CInt. Non-numeric
    ''' text gives 0, which is in range and kept rather than replaced by the default. Out-of-range
    ''' numbers such as 9 become 1, not defaultValue.
    ''' </summary>
    Private Function GetPersistedThreeStatePrintMode(key As String, defaultValue As Integer) As Integer
        Dim rawValue As String = ReadPrintSettingsValue(key, defaultValue.ToString())
        Return NormalizeSalesPrintMode(CInt(Val(rawValue)))
    End Function

    Public Function GetPersistedSalesPrintMode(Optional defaultValue As Integer = 1) As Integer
        Return GetPersistedThreeStatePrintMode("SalesPrintMode", defaultValue)
    End Function

    ''' <summary>
    ''' Barcode print mode shares the 0..2 range and the fallback of 1 with the sales mode.
    ''' </summary>
    Public Function GetPersistedBarcodePrintMode(Optional defaultValue As Integer = 1) As Integer
        Return GetPersistedThreeStatePrintMode("BarcodePrintMode", defaultValue)
    End Function

    Public Function GetPersistedBarcodeLabelLayoutMode(Optional defaultValue As Integer = 0) As Integer
        ' A non-numeric value becomes 0 through Val, and numbers other than 0 or 1 also become 0.
        Return NormalizeBarcodeLabelLayoutMode(CInt(Val(ReadPrintSettingsValue("BarcodeLabelLayoutMode", defaultValue.ToString()))))
    End Function

    Public Function GetPersistedReportPrintMode(Optional defaultValue As Integer = 1) As Integer
        Return GetPersistedThreeStatePrintMode("ReportPrintMode", defaultValue)
    End Function

    Public Function GetPersistedElectronicReceiptMode(Optional defaultValue As Integer = 2) As Integer
        ' Non-numeric text becomes 0 through Val; numbers outside 0..2 become 2.
        Return NormalizeElectronicReceiptMode(CInt(Val(ReadPrintSettingsValue("ElectronicReceiptMode", defaultValue.ToString()))))
    End Function

    Public Function GetPersistedSalesPrinterName() As String
        ' Returns an empty string when the file or the key is missing.
        Return ReadPrintSettingsValue("SalesPrinter", "").Trim()
    End Function

    Public Function GetPersistedBarcodePrinterName() As String
        Return ReadPrintSettingsValue("BarcodePrinter", "").Trim()
    End Function

    Public Function GetPersistedReportPrinterName() As String
        Return ReadPrintSettingsValue("ReportPrinter", "").Trim()
    End Function

    Public Function GetPersistedEtaxPrinterName() As String
        Return ReadPrintSettingsValue("EtaxPrinter", "").Trim()
    End Function

    Public Function GetPersistedShiftClosePrinterName() As String
        Return ReadPrintSettingsValue("ShiftClosePrinter", "").Trim()
    End Function

    Public Function GetPersistedReceiptEndingText(Optional defaultValue As String = "") As String
        ' Looks up the key EndRecipt (case-insensitive); the ini must use that key for the text to
        ' be found.
        Return ReadPrintSettingsValue("EndRecipt", defaultValue).Trim()
    End Function

    Public Function GetPersistedReceiptPrintCustomerCode() As Boolean
        Dim rawValue As String = ReadPrintSettingsValue("ReceiptPrintCustomerCode", "0")
        ' Only '1' or 'true' in any letter case count as enabled; values such as 'yes', or an
        ' absent key, give False.
        Return rawValue = "1" OrElse String.Equals(rawValue, "true", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub ApplyReceiptCustomerCodeToReportData(data As DataSet)
        ' Does nothing unless the ini flag is on. InvoiceInfo uses ReceiptCustomerCode and
        ' Customer uses CustomerID; a table missing that column or Name is skipped. Each row with
        ' a non-empty code has Name rewritten in place, e.g. code 'C12' and name 'Main Store' give
        ' 'C12 - Main Store'. Nothing marks a row as already prefixed, so a second call on the
        ' same DataSet prefixes again.
        If Not GetPersistedReceiptPrintCustomerCode() OrElse data Is Nothing Then Return

        For Each tableName In {"InvoiceInfo", "Customer"}
            If Not data.Tables.Contains(tableName) Then Continue For
            Dim table As DataTable = data.Tables(tableName)
            Dim codeColumn As String = If(tableName = "InvoiceInfo", "ReceiptCustomerCode", "CustomerID")
            If Not table.Columns.Contains("Name") OrElse Not table.Columns.Contains(codeColumn) Then Continue For

            For Each row As DataRow In table.Rows
                ' Convert.ToString turns DBNull into an empty string, so rows without a code are
                ' left unchanged.
                Dim code As String = Convert.ToString(row(codeColumn)).Trim()
                If code = "" Then Continue For
                Dim rowName As String = Convert.ToString(row("Name")).Trim()
                row("Name") = code & " - " & rowName
            Next
        Next
    End Sub

    Public Function GetCompanySettings(connectionString As String, Optional companyId As Integer = 0) As CompanySettingsSnapshot
        ' The schema is ensured first so the SELECT never names a missing column. A positive
        ' companyId selects that row, while zero or a negative value takes the row with the lowest
        ' ID.
        EnsureCompanySettingsSchema(connectionString)

        Dim result As CompanySettingsSnapshot = Nothing
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim sql As String
            If companyId > 0 Then
                sql = "SELECT TOP 1 ID," & vbLf &
                      "        ISNULL(RTRIM(TIN), '')," & vbLf &
                      "        ISNULL(RTRIM(STNo), '')," & vbLf &
                      "        ISNULL(RTRIM(CIN), '')," & vbLf &
                      "        ISNULL(SalesPrintMode, 1)," & vbLf &
                      "        ISNULL(ElectronicReceiptMode, 2)," & vbLf &
                      "        ISNULL(DefaultCustomerID, 0)" & vbLf &
                      " FROM Company" & vbLf &
                      " WHERE ID=@id"
            Else
                sql = "SELECT TOP 1 ID," & vbLf &
                      "        ISNULL(RTRIM(TIN), '')," & vbLf &
                      "        ISNULL(RTRIM(STNo), '')," & vbLf &
                      "        ISNULL(RTRIM(CIN), '')," & vbLf &
                      "        ISNULL(SalesPrintMode, 1)," & vbLf &
                      "        ISNULL(ElectronicReceiptMode, 2)," & vbLf &
                      "        ISNULL(DefaultCustomerID, 0)" & vbLf &
                      " FROM Company" & vbLf &
                      " ORDER BY ID"
            End If

            Using cmd As New SqlCommand(sql, cn)
                If companyId > 0 Then cmd.Parameters.AddWithValue("@id", companyId)
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    If rd.Read() Then
                        result = New CompanySettingsSnapshot With {
                            .CompanyId = If(rd.IsDBNull(0), 0, Convert.ToInt32(rd.GetValue(0))),
                            .TIN = If(rd.IsDBNull(1), "", rd.GetString(1).Trim()),
                            .STNo = If(rd.IsDBNull(2), "", rd.GetString(2).Trim()),
                            .CIN = If(rd.IsDBNull(3), "", rd.GetString(3).Trim()),
                            .SalesPrintMode = NormalizeSalesPrintMode(If(rd.IsDBNull(4), 1, Convert.ToInt32(rd.GetValue(4)))),
                            .ElectronicReceiptMode = NormalizeElectronicReceiptMode(If(rd.IsDBNull(5), 2, Convert.ToInt32(rd.GetValue(5)))),
                            .DefaultCustomerId = If(rd.IsDBNull(6), 0, Convert.ToInt32(rd.GetValue(6)))
                        }
                    End If
                End Using
            End Using
        End Using

        ' With no matching row (empty table or unknown id), the snapshot keeps its property
        ' defaults and CompanyId 0 instead of returning Nothing.
        If result Is Nothing Then
            result = New CompanySettingsSnapshot()
        End If

        ' The ini takes precedence and the database value is only the fallback: database
        ' SalesPrintMode 2 with SalesPrintMode=0 in the ini yields 0, and with no ini key the 2 is
        ' kept.
        result.SalesPrintMode = GetPersistedSalesPrintMode(result.SalesPrintMode)
        ' ReportPrintMode has no database column, so its fallback here is always the class default
        ' of 1.
        result.ReportPrintMode = GetPersistedReportPrintMode(result.ReportPrintMode)
        result.ElectronicReceiptMode = GetPersistedElectronicReceiptMode(result.ElectronicReceiptMode)
        result.SalesPrinterName = GetPersistedSalesPrinterName()
        result.BarcodePrinterName = GetPersistedBarcodePrinterName()
        result.BarcodeLabelLayoutModeValue = GetPersistedBarcodeLabelLayoutMode(result.BarcodeLabelLayoutModeValue)
        result.ReportPrinterName = GetPersistedReportPrinterName()
        result.EtaxPrinterName = GetPersistedEtaxPrinterName()
        result.ShiftClosePrinterName = GetPersistedShiftClosePrinterName()

        Return result
    End Function

    ''' <summary>
    ''' Adds the column only when it is absent, so it can run before every get and set.
    ''' </summary>
    Private Sub EnsureFinanceMovementDefaultSchema(connectionString As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("IF COL_LENGTH('dbo.Company','DefaultFinanceMovementAccountID') IS NULL ALTER TABLE dbo.Company ADD DefaultFinanceMovementAccountID INT NULL;", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function GetDefaultFinanceMovementAccountId(connectionString As String) As Integer
        EnsureFinanceMovementDefaultSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Reads the lowest-ID Company row; NULL becomes 0, and on an empty table ExecuteScalar
            ' returns Nothing, which Convert.ToInt32 turns into 0.
            Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(DefaultFinanceMovementAccountID,0) FROM dbo.Company ORDER BY ID", cn)
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Public Sub SetDefaultFinanceMovementAccountId(connectionString As String, accountId As Integer, userId As String)
        ' Zero clears the default and skips the access check, while negative ids throw. A positive
        ' id must appear among the finance accounts left after EmployeeHelper filters them by the
        ' user's cash access, otherwise InvalidOperationException is thrown before anything is
        ' written.
        If accountId < 0 Then Throw New ArgumentOutOfRangeException(NameOf(accountId))
        If accountId > 0 Then
            Dim accessibleAccounts = EmployeeHelper.FilterFinanceAccountsByCashAccess(
            FinanceAccountHelper.GetFinanceAccountsForCombo(connectionString), connectionString, userId)
            ' DataTable.Select takes a filter expression; accountId is an Integer, so the appended
            ' text is only digits.
            If accessibleAccounts.Select("AccountID = " & accountId.ToString()).Length = 0 Then
                Throw New InvalidOperationException("النقطة المالية غير متاحة أو غير مسموح بها للموظف.")
            End If
        End If
        EnsureFinanceMovementDefaultSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Updates only the lowest-ID Company row; zero affected rows means the table is empty,
            ' which is raised as InvalidOperationException.
            Using cmd As New SqlCommand("UPDATE dbo.Company SET DefaultFinanceMovementAccountID=@id WHERE ID=(SELECT TOP 1 ID FROM dbo.Company ORDER BY ID)", cn)
                cmd.Parameters.AddWithValue("@id", accountId)
                If cmd.ExecuteNonQuery() = 0 Then
                    Throw New InvalidOperationException("احفظ بيانات الشركة أولًا.")
                End If
            End Using
        End Using
    End Sub

    Public Function GetDefaultCustomerId(connectionString As String) As Integer
        EnsureCompanySettingsSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Uses the same lowest-ID row and 0 fallback as GetDefaultFinanceMovementAccountId, so
            ' a NULL DefaultCustomerID reads as 0.
            Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(DefaultCustomerID,0) FROM dbo.Company ORDER BY ID", cn)
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Public Sub SetDefaultCustomerId(connectionString As String, customerId As Integer)
        ' Zero or negative ids are stored as NULL, which GetDefaultCustomerId reads back as 0.
        ' Unlike SetDefaultFinanceMovementAccountId, an empty Company table raises no error here;
        ' the update simply affects no rows.
        EnsureCompanySettingsSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.Company SET DefaultCustomerID=@customerId WHERE ID=(SELECT TOP 1 ID FROM dbo.Company ORDER BY ID)", cn)
                cmd.Parameters.AddWithValue("@customerId", If(customerId > 0, CType(customerId, Object), DBNull.Value))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Module
