' Closes the foreign-currency cash drawers of a point-of-sale shift and reports on them
' afterwards. LoadShiftCurrencyDrawers gives the UI each drawer with its balance, shift sales and
' the safes it may transfer to. ValidateShiftCurrencyCounts checks the counted amounts against
' that same drawer list. CloseShiftCurrencies then posts, inside one transaction, a difference
' movement and an optional transfer movement per counted drawer, and records a PosShiftCurrency
' row. LoadShiftCurrencyLines and FormatShiftCurrencyLine read those rows back, plus plain sales
' for currencies that have no row, for printing.
Imports System.Data.SqlClient

''' <summary>إغلاق الوردية لبوينت أجنبية: عدّ كل درج عملة (المعدود في النهاية) مع التحويل للخزنة دون ترحيل المبيعات تاني.</summary>
Public Module CurrencyShiftHelper

    ''' <summary>
    ''' SHIFT is the movement type for drawer-to-safe transfers, and every posting in
    ''' CloseShiftCurrencies also passes it together with the shift ID.
    ''' </summary>
    Public Const CurrencyMovementShift As String = "SHIFT"
    Public Const CurrencyMovementShiftDiff As String = "SHIFT_DIFF"

    ''' <summary>
    ''' One drawer as loaded for the closing screen; Rate is 0 when the currency has no rate row,
    ''' and Safes holds (AccountID, AccountName) pairs that are valid transfer destinations.
    ''' </summary>
    Public Class ShiftCurrencyDrawer
        Public Property AccountID As Integer
        Public Property DrawerName As String = ""
        Public Property CurrencyCode As String = ""
        Public Property Symbol As String = ""
        Public Property Rate As Decimal
        Public Property Balance As Decimal
        Public Property ShiftSales As Decimal
        Public Property Safes As New List(Of KeyValuePair(Of Integer, String))()
    End Class

    ''' <summary>
    ''' One user entry per drawer; a Nothing Actual means the drawer was not counted, so it is
    ''' skipped on close and must not carry a transfer.
    ''' </summary>
    Public Class ShiftCurrencyCount
        Public Property AccountID As Integer
        Public Property CurrencyCode As String = ""
        Public Property Actual As Decimal?
        Public Property Transfer As Decimal
        Public Property DestinationAccountID As Integer
    End Class

    ''' <summary>خطوط الوردية بتاعة العملات (للطباعة/العرض).</summary>
    Public Class ShiftCurrencyLine
        Public Property CurrencyCode As String = ""
        Public Property Sales As Decimal
        Public Property Expected As Decimal?    ' مخزنة وقت الغلق
        Public Property Actual As Decimal?      ' المعدود وقت الغلق
        Public Property Difference As Decimal?  ' مخزنة وقت الغلق
        Public Property Transfer As Decimal?    ' مخزنة وقت الغلق
        Public Property DestinationName As String = ""
    End Class

    ''' <summary>
    ''' Builds the currency-cash schema first, because the closing postings rely on it. The unique
    ''' index on (ShiftID, DrawerAccountID) makes a second close of the same drawer in the same
    ''' shift fail on insert, which aborts the whole close. It returns True or throws.
    ''' </summary>
    Public Function EnsureShiftCurrencySchema(connectionString As String) As Boolean
        CurrencyCashHelper.EnsureCurrencyCashSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.PosShiftCurrency', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.PosShiftCurrency(
        ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_PosShiftCurrency PRIMARY KEY,
        ShiftID int NOT NULL,
        CurrencyCode nvarchar(3) NOT NULL,
        DrawerAccountID int NOT NULL,
        SalesForeign decimal(18,4) NOT NULL,
        ExpectedForeign decimal(18,4) NOT NULL,
        ActualForeign decimal(18,4) NOT NULL,
        DifferenceForeign decimal(18,4) NOT NULL,
        DifferenceEgp decimal(18,4) NOT NULL,
        TransferForeign decimal(18,4) NOT NULL,
        DestinationAccountID int NULL,
        CreatedAt datetime NOT NULL CONSTRAINT DF_PosShiftCurrency_CreatedAt DEFAULT(GETDATE()),
        ByEmployeeID int NULL CONSTRAINT DF_PosShiftCurrency_ByEmployeeID DEFAULT(" & UserTrackingHelper.ByEmployeeDefaultSql & "));
    CREATE UNIQUE INDEX UX_PosShiftCurrency_Shift ON dbo.PosShiftCurrency(ShiftID, DrawerAccountID);
END;", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>أدراج العملات المربوطة بنقطة البيع، مع مبيعات الوردية والخزن المتاحة للتحويل.</summary>
    Public Function LoadShiftCurrencyDrawers(connectionString As String, posPointId As Integer, shiftId As Integer) _
    As List(Of ShiftCurrencyDrawer)
        Dim result As New List(Of ShiftCurrencyDrawer)()
        ' A non-positive point ID, or a database without the LinkedPosPointID column, yields an
        ' empty list rather than an error.
        If posPointId <= 0 Then Return result
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.FinanceAccount','LinkedPosPointID') IS NULL THEN 0 ELSE 1 END", cn)
                If CInt(cmd.ExecuteScalar()) = 0 Then Return result
            End Using
            ' Drawers are active type-4 accounts linked to this point; shift sales sum only SALE
            ' and CHANGE movements into the drawer for this shift, and the symbol falls back to
            ' the currency code.
            Using cmd As New SqlCommand("
SELECT f.AccountID, f.AccountName, f.CurrencyCode, ISNULL(c.Symbol, f.CurrencyCode), ISNULL(c.Rate, 0), f.ForeignBalance,
       ISNULL((SELECT SUM(m.ForeignAmount) FROM dbo.CurrencyCashMovement m
               WHERE m.ToAccountID = f.AccountID AND m.ShiftID = @S AND m.MovementType IN (N'SALE', N'CHANGE')), 0)
FROM dbo.FinanceAccount f
LEFT JOIN dbo.Currency c ON c.CurrencyCode = f.CurrencyCode
WHERE f.AccountType = 4 AND f.LinkedPosPointID = @P AND ISNULL(f.IsActive, 1) = 1
ORDER BY ISNULL(c.SortOrder, 99), f.CurrencyCode", cn)
                cmd.Parameters.AddWithValue("@P", posPointId)
                cmd.Parameters.AddWithValue("@S", shiftId)
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        result.Add(New ShiftCurrencyDrawer With {
                            .AccountID = dr.GetInt32(0), .DrawerName = dr.GetString(1), .CurrencyCode = dr.GetString(2),
                            .Symbol = dr.GetString(3), .Rate = dr.GetDecimal(4), .Balance = dr.GetDecimal(5), .ShiftSales = dr.GetDecimal(6)})
                    End While
                End Using
            End Using
            ' Safes are active type-4 accounts of the same currency that are not linked to any
            ' point; this runs after the first reader is closed, because the connection can hold
            ' only one open reader.
            For Each d In result
                Using cmd As New SqlCommand("SELECT AccountID, AccountName FROM dbo.FinanceAccount " &
                    "WHERE AccountType = 4 AND CurrencyCode = @C AND LinkedPosPointID IS NULL AND ISNULL(IsActive, 1) = 1 ORDER BY AccountName", cn)
                    cmd.Parameters.AddWithValue("@C", d.CurrencyCode)
                    Using dr = cmd.ExecuteReader()
                        While dr.Read() : d.Safes.Add(New KeyValuePair(Of Integer, String)(dr.GetInt32(0), dr.GetString(1))) : End While
                    End Using
                End Using
            Next
        End Using
        Return result
    End Function

    ''' <summary>يتأكد إن العدّ صحيح: المعدود ≥0 والتحويل مش أكبر من المعدود وبخزنة موجودة.</summary>
    Public Function ValidateShiftCurrencyCounts(drawers As IList(Of ShiftCurrencyDrawer),
                                                counts As IList(Of ShiftCurrencyCount)) As String
        ' Returns the first failing message, or an empty string when every count passes; counts
        ' are matched to drawers by AccountID only.
        For Each c In counts
            Dim d = drawers.FirstOrDefault(Function(x) x.AccountID = c.AccountID)
            If d Is Nothing Then Return "درج " & c.CurrencyCode & " مش موجود."
            If c.Transfer < 0 Then Return "مبلغ تحويل " & c.CurrencyCode & " مينفعش يبقى بالسالب."
            If c.Actual Is Nothing Then
                ' مسّاحه فاضي = احتياطي فقط: محدش يحول سيولته لعملة تانية بسبب نسيان العدّ.
                If c.Transfer > 0 Then Return "اكتب المعدود في درج " & c.CurrencyCode & " قبل التحويل."
                Continue For
            End If
            If c.Actual.Value < 0 Then Return "المعدود في درج " & c.CurrencyCode & " مينفعش يبقى بالسالب."
            If c.Transfer > c.Actual.Value Then Return "تحويل " & c.CurrencyCode & " أكبر من المعدود في الدرج."
            If c.Transfer > 0 AndAlso c.DestinationAccountID <= 0 Then Return "اختار خزنة الـ " & c.CurrencyCode & " اللي هيتحوّل ليها."
            If c.Transfer > 0 AndAlso Not d.Safes.Any(Function(s) s.Key = c.DestinationAccountID) Then Return "خزنة تحويل " & c.CurrencyCode & " مش صالحة."
            ' Only a surplus needs a rate, because it is valued in EGP on close. With balance 100,
            ' actual 120 and rate 0 this fails, while actual 80 with rate 0 passes.
            If c.Actual.Value <> d.Balance AndAlso d.Rate <= 0 AndAlso c.Actual.Value > d.Balance Then
                Return "سعر " & c.CurrencyCode & " مش متسجل، فالزيادة مالهاش قيمة."
            End If
        Next
        Return ""
    End Function

    ''' <summary>إغلاق العملات جزء من الوردية: حركة SHIFT_DIFF للفرق (عجز/زيادة) وحركة SHIFT للتحويل للخزنة.</summary>
    Public Sub CloseShiftCurrencies(connectionString As String, shiftId As Integer, counts As IList(Of ShiftCurrencyCount), notes As String)
        ' Nothing is written, not even the schema, when no drawer was counted.
        If counts Is Nothing OrElse Not counts.Any(Function(c) c.Actual IsNot Nothing) Then Return
        EnsureShiftCurrencySchema(connectionString)
        Dim transferEgp As Decimal
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tx = cn.BeginTransaction()
                ' All drawers share one transaction, so any throw, including the missing-rate and
                ' duplicate-row cases, leaves every drawer unposted because the Using disposes the
                ' transaction without Commit.
                For Each c In counts.Where(Function(x) x.Actual IsNot Nothing)
                    Dim drawerBalance As Decimal, currencyCode As String, rate As Decimal, shiftSales As Decimal
                    ' Expected is taken from the live ForeignBalance rather than from the loaded
                    ' drawer. UPDLOCK and HOLDLOCK keep that row fixed until commit, so the
                    ' difference matches what is posted.
                    Using cmd As New SqlCommand("SELECT f.ForeignBalance, f.CurrencyCode, ISNULL(cu.Rate, 0), " &
                        "ISNULL((SELECT SUM(m.ForeignAmount) FROM dbo.CurrencyCashMovement m " &
                        "WHERE m.ToAccountID = f.AccountID AND m.ShiftID = @S AND m.MovementType IN (N'SALE', N'CHANGE')), 0) " &
                        "FROM dbo.FinanceAccount f WITH (UPDLOCK, HOLDLOCK) LEFT JOIN dbo.Currency cu ON cu.CurrencyCode = f.CurrencyCode " &
                        "WHERE f.AccountID = @A AND f.AccountType = 4", cn, tx)
                        cmd.Parameters.AddWithValue("@A", c.AccountID)
                        cmd.Parameters.AddWithValue("@S", shiftId)
                        Using dr = cmd.ExecuteReader()
                            If Not dr.Read() Then Throw New InvalidOperationException("درج العملة مش موجود.")
                            drawerBalance = dr.GetDecimal(0) : currencyCode = dr.GetString(1) : rate = dr.GetDecimal(2)
                            shiftSales = dr.GetDecimal(3)
                        End Using
                    End Using
                    ' Rounding to 4 places matches the decimal(18,4) columns. For example, a
                    ' balance of 150 and a count of 140 give diff -10.
                    Dim actual As Decimal = Math.Round(c.Actual.Value, 4)
                    Dim diff As Decimal = actual - drawerBalance
                    Dim diffEgp As Decimal = 0
                    Dim baseNote As String = "تسليم وردية " & shiftId & If(String.IsNullOrWhiteSpace(notes), "", " - " & notes.Trim())
                    ' A shortage leaves the drawer (from AccountID to 0) as a positive amount.
                    ' diffEgp comes back from the posting call and is negated, so the stored EGP
                    ' difference carries the same sign as diff.
                    If diff < 0 Then
                        CurrencyCashHelper.PostCurrencyCashMovement(cn, tx, CurrencyMovementShiftDiff, currencyCode, c.AccountID, 0,
                                                                    -diff, 0D, CurrencyMovementShift, shiftId, shiftId,
                                                                    "عجز " & baseNote, diffEgp, -1D, 0L)
                        diffEgp = -diffEgp
                    ElseIf diff > 0 Then
                        ' This repeats the validator's rate check inside the transaction, because
                        ' a surplus is valued with ForeignToEgp(diff, rate).
                        If rate <= 0 Then Throw New InvalidOperationException("سعر " & currencyCode & " مش متسجل.")
                        CurrencyCashHelper.PostCurrencyCashMovement(cn, tx, CurrencyMovementShiftDiff, currencyCode, 0, c.AccountID,
                                                                    diff, CurrencyHelper.ForeignToEgp(diff, rate),
                                                                    CurrencyMovementShift, shiftId, shiftId, "زيادة " & baseNote, diffEgp, -1D, 0L)
                    End If
                    ' تحويل الخزنة (لو موجود) - حركة واحدة SHIFT من الدرج للخزنة
                    If c.Transfer > 0 Then
                        CurrencyCashHelper.PostCurrencyCashMovement(cn, tx, CurrencyMovementShift, currencyCode,
                                                                    c.AccountID, c.DestinationAccountID, c.Transfer, 0D,
                                                                    CurrencyMovementShift, shiftId, shiftId, baseNote, transferEgp, -1D, 0L)
                    End If
                    Using cmd As New SqlCommand("
INSERT dbo.PosShiftCurrency(ShiftID, CurrencyCode, DrawerAccountID, SalesForeign, ExpectedForeign, ActualForeign, DifferenceForeign, DifferenceEgp, TransferForeign, DestinationAccountID)
VALUES (@S, @C, @A, @Sales, @E, @Act, @D, @DE, @T, NULLIF(@Dest, 0));", cn, tx)
                        cmd.Parameters.AddWithValue("@S", shiftId)
                        cmd.Parameters.AddWithValue("@C", currencyCode)
                        cmd.Parameters.AddWithValue("@A", c.AccountID)
                        cmd.Parameters.AddWithValue("@Sales", shiftSales)
                        cmd.Parameters.AddWithValue("@E", drawerBalance)
                        cmd.Parameters.AddWithValue("@Act", actual)
                        cmd.Parameters.AddWithValue("@D", diff)
                        cmd.Parameters.AddWithValue("@DE", diffEgp)
                        cmd.Parameters.AddWithValue("@T", c.Transfer)
                        ' Without a transfer the destination is sent as 0, and NULLIF stores it as
                        ' NULL.
                        cmd.Parameters.AddWithValue("@Dest", If(c.Transfer > 0, c.DestinationAccountID, 0))
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                ' Commit happens only after every counted drawer has been posted and recorded.
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>خطوط الوردية لكل عملة: المسجّلة في PosShiftCurrency + مبيعات العملات اللي مالهاش سطر مسجّل.</summary>
    Public Function LoadShiftCurrencyLines(cn As SqlConnection, shiftId As Integer) As List(Of ShiftCurrencyLine)
        Dim result As New List(Of ShiftCurrencyLine)()
        Dim have As Integer
        ' Bit 1 means the movement table exists and bit 2 means PosShiftCurrency exists. For
        ' example, 1 gives sales-only lines and 3 adds recorded rows, while 0 or 2 return an empty
        ' list, because the sales query below needs the movement table.
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.CurrencyCashMovement', N'U') IS NULL THEN 0 ELSE 1 END +
       CASE WHEN OBJECT_ID(N'dbo.PosShiftCurrency', N'U') IS NULL THEN 0 ELSE 2 END", cn)
            have = CInt(cmd.ExecuteScalar())
            If (have And 1) = 0 Then Return result
            If (have And 2) <> 0 Then
                ' Recorded rows come first and carry every figure; the destination name is empty
                ' when there was no transfer.
                Using c2 As New SqlCommand("SELECT p.CurrencyCode, p.SalesForeign, p.ExpectedForeign, p.ActualForeign, p.DifferenceForeign, p.TransferForeign, ISNULL(d.AccountName, N'')
FROM dbo.PosShiftCurrency p LEFT JOIN dbo.FinanceAccount d ON d.AccountID = p.DestinationAccountID WHERE p.ShiftID = @S ORDER BY p.CurrencyCode", cn)
                    c2.Parameters.AddWithValue("@S", shiftId)
                    Using dr = c2.ExecuteReader()
                        While dr.Read()
                            result.Add(New ShiftCurrencyLine With {
                                .CurrencyCode = dr.GetString(0), .Sales = dr.GetDecimal(1), .Expected = dr.GetDecimal(2),
                                .Actual = dr.GetDecimal(3), .Difference = dr.GetDecimal(4), .Transfer = dr.GetDecimal(5),
                                .DestinationName = dr.GetString(6)})
                        End While
                    End Using
                End Using
            End If
        End Using
        ' عملات ليها مبيعات في الوردية ومالهاش سطر مسجّل: اعرض مبيعاتها بس
        Using cmd As New SqlCommand("SELECT CurrencyCode, SUM(ForeignAmount) FROM dbo.CurrencyCashMovement
WHERE ShiftID = @S AND MovementType IN (N'SALE', N'CHANGE') GROUP BY CurrencyCode ORDER BY CurrencyCode", cn)
            cmd.Parameters.AddWithValue("@S", shiftId)
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    Dim mcode As String = dr.GetString(0)
                    If Not result.Any(Function(x) x.CurrencyCode = mcode) Then
                        result.Add(New ShiftCurrencyLine With {.CurrencyCode = mcode, .Sales = dr.GetDecimal(1)})
                    End If
                End While
            End Using
        End Using
        Return result
    End Function

    Public Function FormatShiftCurrencyLine(line As ShiftCurrencyLine) As String
        Dim s As String = line.CurrencyCode & ": مبيعات " & line.Sales.ToString("0.##")
        ' A non-null Actual marks a recorded row, whose Expected, Difference and Transfer are all
        ' set, so .Value is read without checks; sales-only lines print just their sales.
        If line.Actual IsNot Nothing Then
            s &= " | المتوقع " & line.Expected.Value.ToString("0.##") & " | المعدود " & line.Actual.Value.ToString("0.##")
            ' The sign picks the shortage or surplus label and the absolute value is shown. With
            ' "0.##", -3.2500 prints as shortage 3.25 and 10.0000 prints as 10.
            If line.Difference.Value <> 0 Then
                s &= " | " & If(line.Difference.Value < 0, "عجز ", "زيادة ") & Math.Abs(line.Difference.Value).ToString("0.##")
            End If
            If line.Transfer.Value > 0 Then s &= " | تحويل " & line.Transfer.Value.ToString("0.##") & If(line.DestinationName <> "", " لـ " & line.DestinationName, "")
        End If
        Return s
    End Function

End Module
