Option Strict On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq

Public Module OperatingExpenseReportHelper

    ''' <summary>
    ''' Lists operating-expense disbursements (financial movements whose target is
    ''' "بند الصرف") for the given date range.
    ''' </summary>
    Public Function LoadOperatingExpenseReport(connectionString As String, dateFrom As Date, dateTo As Date, useEntryDate As Boolean) As DataTable
        ' Only the date parts are compared, so a single-day range is allowed.
        If dateFrom.Date > dateTo.Date Then
            Throw New ArgumentException("تاريخ البداية يجب أن يسبق تاريخ النهاية.")
        End If
        ' Use the entry date when requested, falling back to the movement date when it is missing.
        Dim dateExpr = If(useEntryDate, "ISNULL(CreatedAt, MovementDate)", "MovementDate")
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            ' dateExpr is always one of the two fixed expressions above. Only disbursement
            ' movements whose target type is OTHER are listed.
            Using cmd As New SqlCommand("SELECT MovementID AS [المسلسل], " & dateExpr & " AS [التاريخ]," & vbLf &
                                        "LTRIM(RTRIM(ISNULL(ToEntityName,N''))) AS [بند الصرف]," & vbLf &
                                        "ISNULL(FromEntityName,N'') AS [الصرف من], Amount AS [القيمة]," & vbLf &
                                        "ISNULL(CreatedByUserName,N'') AS [المستخدم], ISNULL(Notes,N'') AS [ملاحظات]" & vbLf &
                                        "FROM dbo.FinanceMovement" & vbLf &
                                        "WHERE OperationName=N'صرف' AND ToTypeKey='OTHER'" & vbLf &
                                        "AND " & dateExpr & ">=@From AND " & dateExpr & "<@Until" & vbLf &
                                        "ORDER BY " & dateExpr & " DESC, MovementID DESC", cn)
                cmd.Parameters.Add("@From", SqlDbType.DateTime).Value = dateFrom.Date
                ' The range is half-open and ends at midnight after dateTo. This covers the whole
                ' last day whatever its time.
                cmd.Parameters.Add("@Until", SqlDbType.DateTime).Value = dateTo.Date.AddDays(1)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Groups a loaded expense report (mode: 1 by month, 2 by expense item).
    ''' Grouping happens locally, so changing the grouping never hits the database.
    ''' </summary>
    Public Function SummarizeOperatingExpenses(source As DataTable, mode As Integer) As DataTable
        ' Mode 0 returns a copy, so the caller can change it without touching the source table.
        If mode = 0 Then
            Return source.Copy()
        End If
        Dim dt As New DataTable()
        ' Any mode other than 0 or 1 groups by expense item. Source columns must carry the aliases
        ' set in LoadOperatingExpenseReport.
        dt.Columns.Add(If(mode = 1, "الشهر", "بند الصرف"), GetType(String))
        dt.Columns.Add("عدد الحركات", GetType(Integer))
        dt.Columns.Add("الإجمالي", GetType(Decimal))
        ' The yyyy/MM key sorts chronologically as text. Item names are already trimmed in SQL, so
        ' stray spaces do not split groups.
        Dim groups = source.AsEnumerable().GroupBy(Function(row) If(mode = 1, CDate(row("التاريخ")).ToString("yyyy/MM"), CStr(row("بند الصرف"))))
        For Each g In groups.OrderBy(Function(item) item.Key)
            dt.Rows.Add(g.Key, g.Count(), g.Sum(Function(row) CDec(row("القيمة"))))
        Next
        Return dt
    End Function

End Module
