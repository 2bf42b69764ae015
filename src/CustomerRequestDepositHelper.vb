''' <summary>
''' عربون طلبات العملاء + صرف العربون كحركة مالية (custody-aware).
'''
''' سيناريوهات العربون:
'''   - دفع العربون: -> حركة "توريد" من العميل لنقطة البيع (بيدخل فلوس الدرج). لازم شيفت مفتوح.
'''   - لو نقطة البيع مش مربوطة بجهاز/درج: ما نسمحش بإضافة عربون (مفيش درج نسجل الفلوس فيه).
'''   - الطلب يتلغي وفيه عربون: لو العميل عايز فلوسه بنسجل "صرف" من الدرج للعميل،
'''     ولازم يكون فيه شيفت مفتوح، وإلا العربون بيفضل رصيد دائن عند العميل.
'''   - عند تحويل الطلب لفاتورة: العربونات المحجوزة بتتعلّم إنها اتخصمت من الفاتورة.
''' </summary>
Public Module CustomerRequestDepositHelper

    ''' <summary>حالة العربونات.</summary>
    Public Const DepositHeld As Integer = 0
    ''' <summary>
    ''' Status values stored in CustomerRequestDeposit.Status. Held (0) is the column default and
    ''' the only status counted in DepositAmount totals. The apply and close updates filter on
    ''' Status=0, so a deposit leaves Held at most once.
    ''' </summary>
    Public Const DepositApplied As Integer = 1
    Public Const DepositRefunded As Integer = 2
    Public Const DepositKeptAsCredit As Integer = 3

    ''' <summary>سبب حركة توريد العربون.</summary>
    Public Const DepositReceiptReason As String = "عربون طلب عميل"
    ''' <summary>سبب حركة صرف رد العربون.</summary>
    Public Const DepositRefundReason As String = "رد عربون طلب عميل"

    ''' <summary>
    ''' Holds keys of the form "server|database", compared case-insensitively. Once a key is
    ''' present, EnsureDepositSchema skips its DDL for that database for the rest of the process,
    ''' until ResetDepositSchemaCache clears the set.
    ''' </summary>
    Private ReadOnly _depositSchemaReadyFor As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Maps a status code to its display text. Any unknown value falls back to the number itself,
    ''' so 7 returns "7".
    ''' </summary>
    Public Function GetDepositStatusText(status As Integer) As String
        Select Case status
            Case DepositHeld : Return "محجوز للطلب"
            Case DepositApplied : Return "اتخصم من فاتورة"
            Case DepositRefunded : Return "اترد للعميل"
            Case DepositKeptAsCredit : Return "رصيد دائن للعميل"
            Case Else : Return status.ToString()
        End Select
    End Function

    ''' <summary>
    ''' The key is added only after the DDL batch succeeds, so a failed run is retried on the next
    ''' call. The lock is not held while the DDL runs, so two threads can both run the batch; its IF
    ''' guards skip objects that already exist. When tr is given, the batch runs inside the caller's
    ''' transaction.
    ''' </summary>
    Public Sub EnsureDepositSchema(cn As SqlClient.SqlConnection, Optional tr As SqlClient.SqlTransaction = Nothing)
        Dim key As String = cn.DataSource & "|" & cn.Database
        SyncLock _depositSchemaReadyFor
            If _depositSchemaReadyFor.Contains(key) Then Return
        End SyncLock
        ' Prepares the CustomerRequest schema first, because the deposit queries below update
        ' CustomerRequest.DepositAmount and join against that table.
        CustomerRequestHelper.EnsureCustomerRequestSchema(cn, tr)
        ' The same batch serves both new and older databases. CREATE TABLE runs only when the
        ' table is missing, and the COL_LENGTH checks add MovementID, RefundMovementID and
        ' TrkClosedByEmployeeID to tables created without them. The index checks look up the name
        ' in sys.indexes without filtering by table.
        Using cmd As New SqlClient.SqlCommand("
IF OBJECT_ID('dbo.CustomerRequestDeposit','U') IS NULL
CREATE TABLE dbo.CustomerRequestDeposit (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    OrderNo INT NOT NULL,
    CustomerCode NVARCHAR(50) NOT NULL,
    CustomerName NVARCHAR(150) NULL,
    Amount DECIMAL(18,2) NOT NULL,
    MovementID INT NULL,
    ReceiptNo NVARCHAR(20) NULL,
    ShiftID INT NULL,
    Status INT NOT NULL CONSTRAINT DF_CustomerRequestDeposit_Status DEFAULT(0),
    CreatedAt DATETIME NOT NULL CONSTRAINT DF_CustomerRequestDeposit_CreatedAt DEFAULT(GETDATE()),
    CreatedBy NVARCHAR(100) NULL,
    CreatedDevice NVARCHAR(100) NULL,
    ClosedAt DATETIME NULL,
    ClosedBy NVARCHAR(100) NULL,
    InvoiceNo NVARCHAR(50) NULL,
    RefundMovementID INT NULL,
    Notes NVARCHAR(300) NULL);
IF COL_LENGTH('dbo.CustomerRequestDeposit','MovementID') IS NULL ALTER TABLE dbo.CustomerRequestDeposit ADD MovementID INT NULL;
IF COL_LENGTH('dbo.CustomerRequestDeposit','RefundMovementID') IS NULL ALTER TABLE dbo.CustomerRequestDeposit ADD RefundMovementID INT NULL;
IF COL_LENGTH('dbo.CustomerRequestDeposit','TrkClosedByEmployeeID') IS NULL ALTER TABLE dbo.CustomerRequestDeposit ADD TrkClosedByEmployeeID INT NULL;
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_CustomerRequestDeposit_Order')
    CREATE INDEX IX_CustomerRequestDeposit_Order ON dbo.CustomerRequestDeposit(OrderNo, Status);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_CustomerRequestDeposit_Customer')
    CREATE INDEX IX_CustomerRequestDeposit_Customer ON dbo.CustomerRequestDeposit(CustomerCode, Status);", cn, tr)
            cmd.ExecuteNonQuery()
        End Using
        SyncLock _depositSchemaReadyFor
            _depositSchemaReadyFor.Add(key)
        End SyncLock
    End Sub

    ''' <summary>
    ''' After clearing, the next EnsureDepositSchema call re-runs the DDL batch for every database
    ''' it is given.
    ''' </summary>
    Public Sub ResetDepositSchemaCache()
        SyncLock _depositSchemaReadyFor
            _depositSchemaReadyFor.Clear()
        End SyncLock
    End Sub

    ' ————————————————————————————————————————————
    ' فحوصات "هل ممكن نقطة البيع تتعامل بعربون؟"
    ' ————————————————————————————————————————————

    Private Class CustomerParty
        ''' <summary>
        ''' The numeric Customer.ID, used as the entity id in finance movements. Code and Name hold
        ''' the trimmed CustomerID and Name.
        ''' </summary>
        Public ID As Integer
        Public Code As String = ""
        Public Name As String = ""
    End Class

    ''' <summary>
    ''' Opens its own connection and matches the trimmed input against RTRIM(CustomerID). If codes
    ''' are duplicated, the row with the lowest ID wins. It returns Nothing when no row matches, and
    ''' ISNULL on Name lets GetString read it without a DBNull check.
    ''' </summary>
    Private Function FindCustomer(connectionString As String, customerCode As String) As CustomerParty
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand("SELECT TOP 1 ID, RTRIM(CustomerID), RTRIM(ISNULL([Name],N'')) FROM dbo.Customer WHERE RTRIM(CustomerID)=@Code ORDER BY ID", cn)
                cmd.Parameters.AddWithValue("@Code", If(customerCode, "").Trim())
                Using r As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    If Not r.Read() Then Return Nothing
                    Return New CustomerParty With {.ID = Convert.ToInt32(r(0)), .Code = r.GetString(1), .Name = r.GetString(2)}
                End Using
            End Using
        End Using
    End Function

    ''' <summary>يقرأ نقطة البيع اللي الجهاز ده مربوط بيها (لا ينشئ ربط جديد).</summary>
    Private Function GetDevicePosPoint(ByRef pointId As Integer, ByRef pointName As String) As Boolean
        ' The ByRef outputs are filled even when the function returns False. Only a positive point
        ' id counts as linked, and a null name becomes "".
        pointId = FinanceRuntimeContext.CurrentPosPointId
        pointName = If(FinanceRuntimeContext.CurrentPosPointName, "").Trim()
        Return pointId > 0
    End Function

    ''' <summary>
    ''' هل نقدر ندخل عربون لعميل ده؟ لازم: العميل متسجل (موجود)، ونقطة البيع مربوطة بجهاز فيه شيفت مفتوح
    ''' (علشان فيه درج نقدي نسجل فيه الفلوس). رجعت "" لو مسموح، وإلا السبب.
    ''' </summary>
    Public Function ValidateDepositAllowed(connectionString As String, customerCode As String) As String
        ' The checks run in a fixed order: cash-customer code, then existence in Customer, then
        ' the drawer. The first failure wins, and an empty string means allowed.
        Dim code = If(customerCode, "").Trim()
        ' A cash-customer code is rejected before any database call, because the deposit must be
        ' posted to a registered customer's account.
        If CashCustomerHelper.IsCashCustomerCode(code) Then
            Return "العربون لازم يكون على عميل متسجل بكود (علشان يتقيد على حسابه). اختار العميل من البحث أو سجّله الأول."
        End If
        Try
            Dim cust = FindCustomer(connectionString, code)
            If cust Is Nothing Then Return "كود العميل """ & code & """ مش موجود في العملاء."
        Catch ex As Exception
            ' A lookup exception is returned as its message text rather than thrown, so callers
            ' always get a string back.
            Return ex.Message
        End Try
        ' Reached only for an existing registered customer; the drawer rules decide the final
        ' answer.
        Return ValidateDrawer(connectionString)
    End Function

    ''' <summary>
    ''' فحص الدرج (نقطة البيع المربوطة بجهاز + شيفت مفتوح) لأي عملية فلوس من/إلى الدرج.
    ''' رجعت "" لو سليم، وإلا سبب قابل للعرض للمستخدم ليه مينفعش.
    ''' </summary>
    Private Function ValidateDrawer(connectionString As String) As String
        ' Shared by deposit receipt and refund. It returns "" when the device has a POS point and
        ' that point has an open shift; otherwise it returns a user-facing reason.
        Dim pointId As Integer : Dim pointName As String = ""
        If Not GetDevicePosPoint(pointId, pointName) Then
            Return "الجهاز ده مش مربوط بنقطة بيع، فمفيش درج تدخله أو تطلع منه الفلوس. اربط الجهاز بنقطة بيع من الإعدادات."
        End If
        ' Only HasValue matters here; the shift id itself is not used by this check.
        If Not PosShiftHelper.GetCurrentOpenShiftId(connectionString, pointId).HasValue Then
            Return "مفيش شيفت مفتوح لنقطة البيع «" & pointName & "». افتح الشيفت الأول."
        End If
        Return ""
    End Function

    ' ————————————————————————————————————————————
    ' بناء حركات مالية
    ' ————————————————————————————————————————————

    ''' <summary>يبني حركة مالية موحدة بالاتجاه اللي يناسب: true = من العميل → نقطة البيع، false = من نقطة البيع → العميل.</summary>
    Private Function BuildMovement(operation As String, reason As String, fromCustomer As Boolean,
                                   customer As CustomerParty, pointId As Integer, pointName As String,
                                   amount As Decimal, notes As String, userId As String) As FinanceMovementSaveRequest
        ' MovementDate is the local clock at build time and UserId is trimmed. The caller supplies
        ' the operation name and amount unchanged.
        Dim req As New FinanceMovementSaveRequest With {
            .MovementDate = DateTime.Now,
            .OperationName = operation,
            .Reason = reason,
            .Amount = amount,
            .Notes = notes,
            .UserId = If(userId, "").Trim()
        }
        ' The POS point side never carries a code (always ""), only its id and name. The customer
        ' side carries id, code and name from the CustomerParty.
        If fromCustomer Then
            req.FromTypeKey = "CUSTOMER" : req.FromEntityId = customer.ID : req.FromEntityCode = customer.Code : req.FromEntityName = customer.Name
            req.ToTypeKey = "POS_POINT" : req.ToEntityId = pointId : req.ToEntityCode = "" : req.ToEntityName = pointName
        Else
            req.FromTypeKey = "POS_POINT" : req.FromEntityId = pointId : req.FromEntityCode = "" : req.FromEntityName = pointName
            req.ToTypeKey = "CUSTOMER" : req.ToEntityId = customer.ID : req.ToEntityCode = customer.Code : req.ToEntityName = customer.Name
        End If
        Return req
    End Function

    ''' <summary>
    ''' Pads the id to at least six digits: 42 gives "FM-000042" and 1234567 gives "FM-1234567". The
    ''' result is used as the deposit receipt number and in notes and log lines.
    ''' </summary>
    Public Function FormatMovementNo(movementId As Integer) As String
        Return "FM-" & movementId.ToString("000000")
    End Function

    ' ————————————————————————————————————————————
    ' إضافة عربون
    ' ————————————————————————————————————————————

    ''' <summary>
    ''' يسجل حركة نقدية (توريد من العميل لنقطة البيع) + سجل عربون مرتبط بالطلب، من غير منطق منع مكرر
    ''' (ينفع أكتر من عربون على نفس الطلب). يرجع رقم إيصال العربون.
    ''' - لازم الشيفت مفتوح (الفلوس بتتسجل في درج نقطة البيع).
    ''' - لازم العميل عنده كود (علشان الحركة تتقيد على حسابه).
    ''' </summary>
    Public Function AddDeposit(connectionString As String, orderNo As Integer, customerCode As String,
                               customerName As String, amount As Decimal, userId As String,
                               Optional source As String = "") As String
        ' Rounds to two decimals to match the DECIMAL(18,2) column: 10.005 becomes 10.01. 0.004
        ' becomes 0.00, which the next check then rejects.
        amount = Decimal.Round(amount, 2, MidpointRounding.AwayFromZero)
        If amount <= 0 Then Throw New InvalidOperationException("مبلغ العربون لازم يكون أكبر من صفر.")
        ' A deposit needs a saved order number. Orders whose number is 0 or negative are refused
        ' before any validation or money movement.
        If orderNo <= 0 Then Throw New InvalidOperationException("احفظ الطلب الأول.")

        ' All validation happens before the finance movement is written, so a rejected deposit
        ' leaves no cash record.
        Dim err = ValidateDepositAllowed(connectionString, customerCode)
        If err <> "" Then Throw New InvalidOperationException(err)

        ' Looks the customer up again for id, code and name. The POS point is re-read without
        ' checking the result, because ValidateDrawer has already required a linked point.
        Dim cust = FindCustomer(connectionString, customerCode)
        Dim pointId As Integer : Dim pointName As String = ""
        GetDevicePosPoint(pointId, pointName)

        ' حركة نقدية: توريد من العميل لنقطة البيع
        Dim req = BuildMovement("توريد", DepositReceiptReason, True, cust, pointId, pointName,
                                amount, ("عربون الأوردر " & CustomerRequestHelper.FormatRequestNo(orderNo)), userId)
        ' The returned MovementId becomes both the receipt number and the deposit's MovementID. On
        ' failure, the service's message is thrown and nothing else is written.
        Dim res = FinanceMovementHelper.SaveFinanceMovement(connectionString, req)
        If Not res.Success Then Throw New InvalidOperationException(res.Message)

        Dim receiptNo = FormatMovementNo(res.MovementId)
        ' تسجيل العربون في خطوة منفصلة عن التوريد: لو فشل التسجيل ده، التوريد (اللي اتسجل بنجاح)
        ' ما بيتمسحش، وبنبلغ إن الحركة المالية اتسجلت بس ما اتربطتش بالطلب.
        Try
            Using cn As New SqlClient.SqlConnection(connectionString)
                cn.Open()
                ' The schema is ensured on this connection before the transaction opens, so the
                ' DDL does not run inside it.
                EnsureDepositSchema(cn)
                Using tr = cn.BeginTransaction()
                    ' ShiftID is copied from the saved FinanceMovement row; if no row has that
                    ' MovementID, the INSERT adds nothing. DepositAmount is then recomputed as the
                    ' sum of held deposits and written to every request row of the order. For
                    ' example, held deposits of 100 and 50 give 150 on each row.
                    Using cmd As New SqlClient.SqlCommand("
INSERT INTO dbo.CustomerRequestDeposit(OrderNo, CustomerCode, CustomerName, Amount, MovementID, ReceiptNo, ShiftID, CreatedBy, CreatedDevice)
SELECT @OrderNo, @Code, @Name, @Amount, @MovementID, @No, ShiftID, @User, @Device FROM dbo.FinanceMovement WHERE MovementID=@MovementID;
UPDATE dbo.CustomerRequest SET DepositAmount =
    (SELECT ISNULL(SUM(Amount),0) FROM dbo.CustomerRequestDeposit WHERE OrderNo=@OrderNo AND Status=0)
WHERE ISNULL(OrderNo, ID) = @OrderNo;", cn, tr)
                        cmd.Parameters.AddWithValue("@OrderNo", orderNo)
                        cmd.Parameters.AddWithValue("@Code", cust.Code)
                        ' An explicit customer name from the caller overrides the stored Customer
                        ' name; a blank one falls back to it.
                        cmd.Parameters.AddWithValue("@Name", If(String.IsNullOrWhiteSpace(customerName), cust.Name, customerName.Trim()))
                        cmd.Parameters.AddWithValue("@Amount", amount)
                        cmd.Parameters.AddWithValue("@MovementID", res.MovementId)
                        cmd.Parameters.AddWithValue("@No", receiptNo)
                        cmd.Parameters.AddWithValue("@User", If(userId, "").Trim())
                        cmd.Parameters.AddWithValue("@Device", PosShiftHelper.GetCurrentTerminalName())
                        cmd.ExecuteNonQuery()
                    End Using
                    ' One log entry is written per request row of the order, inside the same
                    ' transaction, so the log lines commit or roll back together with the deposit
                    ' row.
                    For Each rid In GetOrderRequestIds(cn, tr, orderNo)
                        CustomerRequestHelper.LogCustomerRequest(cn, tr, rid, "عربون", userId, If(source = "", "شاشة طلبات العملاء", source), amount.ToString("0.00") & " — توريد نقدية " & receiptNo & " — " & pointName)
                    Next
                    tr.Commit()
                End Using
            End Using
        Catch ex As Exception
            ' Any failure in the linking step is rethrown with the receipt number, so the user can
            ' find the cash movement that was already saved.
            Throw New InvalidOperationException("اتسجلت حركة التوريد " & receiptNo & " بس ما اتربطتش بالطلب: " & ex.Message)
        End Try
        Return receiptNo
    End Function

    ''' <summary>
    ''' Request rows are grouped by ISNULL(OrderNo, ID), so a request with no OrderNo acts as its
    ''' own order under its ID. The query runs on the caller's connection and transaction.
    ''' </summary>
    Private Function GetOrderRequestIds(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, orderNo As Integer) As List(Of Integer)
        Dim list As New List(Of Integer)
        Using cmd As New SqlClient.SqlCommand("SELECT ID FROM dbo.CustomerRequest WHERE ISNULL(OrderNo, ID)=@OrderNo ORDER BY ID", cn, tr)
            cmd.Parameters.AddWithValue("@OrderNo", orderNo)
            Using r As SqlClient.SqlDataReader = cmd.ExecuteReader()
                While r.Read() : list.Add(r.GetInt32(0)) : End While
            End Using
        End Using
        Return list
    End Function

#Region "قراءة العربونات"

    ''' <summary>
    ''' A row snapshot of CustomerRequestDeposit. ShiftID is nullable because the column allows
    ''' NULL.
    ''' </summary>
    Public Class DepositInfo
        Public Property ID As Integer
        Public Property OrderNo As Integer
        Public Property CustomerCode As String = ""
        Public Property CustomerName As String = ""
        Public Property Amount As Decimal
        Public Property ReceiptNo As String = ""
        Public Property ShiftID As Integer?
        Public Property Status As Integer
        Public Property CreatedAt As DateTime
    End Class

    ''' <summary>يقرأ كل العربونات بترشيح SQL (مثلاً "OrderNo=@OrderNo AND Status=0").</summary>
    Public Function LoadDeposits(connectionString As String, whereSql As String, ParamArray parameters() As SqlClient.SqlParameter) As List(Of DepositInfo)
        ' whereSql is placed directly after WHERE and must use only parameters passed in
        ' parameters. Results are ordered by ID. The reader indexes below depend on the column
        ' order in the SELECT.
        Dim list As New List(Of DepositInfo)
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            EnsureDepositSchema(cn)
            Using cmd As New SqlClient.SqlCommand("SELECT ID, OrderNo, CustomerCode, ISNULL(CustomerName,N''), Amount, ISNULL(ReceiptNo,N''), ShiftID, Status, CreatedAt FROM dbo.CustomerRequestDeposit WHERE " & whereSql & " ORDER BY ID", cn)
                If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
                Using r As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While r.Read()
                        ' ISNULL in the SELECT lets GetString read CustomerName and ReceiptNo
                        ' without DBNull checks. ShiftID is the one column tested with IsDBNull.
                        list.Add(New DepositInfo With {
                            .ID = r.GetInt32(0), .OrderNo = r.GetInt32(1), .CustomerCode = r.GetString(2),
                            .CustomerName = r.GetString(3), .Amount = r.GetDecimal(4), .ReceiptNo = r.GetString(5),
                            .ShiftID = If(r.IsDBNull(6), CType(Nothing, Integer?), r.GetInt32(6)),
                            .Status = r.GetInt32(7), .CreatedAt = r.GetDateTime(8)
                        })
                    End While
                End Using
            End Using
        End Using
        Return list
    End Function

    Public Function GetHeldDepositsForOrder(connectionString As String, orderNo As Integer) As List(Of DepositInfo)
        ' Held deposits of one order are those with Status 0; applied, refunded and credit rows
        ' are excluded.
        Return LoadDeposits(connectionString, "OrderNo=@OrderNo AND Status=0", New SqlClient.SqlParameter("@OrderNo", orderNo))
    End Function

    ''' <summary>
    ''' العربونات المحجوزة اللي تنفع تتخصم من فاتورة فيها الأصناف/الطلبات دي: كل العربونات المحجوزة للعميل
    ''' المربوطة بطلب (حالته 0 أو 1 أو 2) فيه صنف من أصناف الفاتورة أو من الطلبات المحددة.
    ''' </summary>
    Public Function GetHeldDepositsForInvoice(connectionString As String, customerCode As String, productIds As IEnumerable(Of Integer), requestIds As IEnumerable(Of Integer)) As List(Of DepositInfo)
        ' Cash customers get an empty list. The ids are reduced to distinct positive values, and
        ' if none remain the method returns an empty list without running a query.
        Dim code = If(customerCode, "").Trim()
        If CashCustomerHelper.IsCashCustomerCode(code) Then Return New List(Of DepositInfo)
        Dim pids = If(productIds, Enumerable.Empty(Of Integer)()).Where(Function(x) x > 0).Distinct().ToList()
        Dim rids = If(requestIds, Enumerable.Empty(Of Integer)()).Where(Function(x) x > 0).Distinct().ToList()
        If pids.Count = 0 AndAlso rids.Count = 0 Then Return New List(Of DepositInfo)
        Dim passParts As New List(Of String)
        ' The integer ids are joined into the SQL text, and the two conditions are OR-ed together.
        ' For example, products {5,7} with no request ids give "(r.ProductID IN (5,7))".
        If pids.Count > 0 Then passParts.Add("r.ProductID IN (" & String.Join(",", pids) & ")")
        If rids.Count > 0 Then passParts.Add("r.ID IN (" & String.Join(",", rids) & ")")
        ' Matches held deposits whose trimmed customer code equals the input and whose order
        ' number belongs to a request with status 0, 1 or 2 that passes the product or request
        ' filter.
        Return LoadDeposits(connectionString,
                            "Status=0 AND RTRIM(CustomerCode)=@Code AND OrderNo IN (SELECT ISNULL(r.OrderNo, r.ID) FROM dbo.CustomerRequest r WHERE r.Status IN (0,1,2) AND (" & String.Join(" OR ", passParts) & "))",
                            New SqlClient.SqlParameter("@Code", code))
    End Function

    ''' <summary>بيعلّم العربونات المحددة إنها اتخصمت من فاتورة، ويحدّث إجمالي العربون على الأوردرات المتأثرة.</summary>
    Public Sub MarkDepositsApplied(connectionString As String, depositIds As IEnumerable(Of Integer), invoiceNo As String, userId As String)
        ' Duplicate ids are removed; an empty or null list returns without opening a connection.
        Dim ids = If(depositIds, Enumerable.Empty(Of Integer)()).Distinct().ToList()
        If ids.Count = 0 Then Return
        Try
            Using cn As New SqlClient.SqlConnection(connectionString)
                cn.Open()
                EnsureDepositSchema(cn)
                Dim affectedOrders As New List(Of Tuple(Of Integer, Decimal))
                ' Only rows still at Status 0 change. OUTPUT returns the order number and amount
                ' of each changed row, so ids already applied or closed produce no refresh or log.
                ' The employee column takes a SQL fragment built by
                ' UserTrackingHelper.TrackActorSql around @User.
                Using cmd As New SqlClient.SqlCommand("UPDATE dbo.CustomerRequestDeposit SET Status=1, ClosedAt=GETDATE(), ClosedBy=@User, TrkClosedByEmployeeID=" & UserTrackingHelper.TrackActorSql("@User") & ", InvoiceNo=@Inv OUTPUT inserted.OrderNo, inserted.Amount " &
                                                      "WHERE Status=0 AND ID IN (" & String.Join(",", ids) & ")", cn)
                    cmd.Parameters.AddWithValue("@User", If(userId, ""))
                    cmd.Parameters.AddWithValue("@Inv", If(invoiceNo, ""))
                    Using r As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        ' The rows are collected first because the reader must be closed before
                        ' further commands run on this connection.
                        While r.Read() : affectedOrders.Add(Tuple.Create(r.GetInt32(0), r.GetDecimal(1))) : End While
                    End Using
                End Using
                For Each ord In affectedOrders
                    ' Runs without a transaction. An order with two applied deposits appears
                    ' twice, so its total is refreshed twice and each deposit gets its own log
                    ' line.
                    RefreshOrderDepositAmount(cn, Nothing, ord.Item1)
                    For Each rid In GetOrderRequestIds(cn, Nothing, ord.Item1)
                        CustomerRequestHelper.LogCustomerRequest(cn, Nothing, rid, "العربون اتخصم من فاتورة", userId, "فاتورة البيع", ord.Item2.ToString("0.00") & " — فاتورة " & invoiceNo)
                    Next
                Next
            End Using
        Catch
            Throw
        End Try
    End Sub

    Private Sub RefreshOrderDepositAmount(cn As SqlClient.SqlConnection, tr As SqlClient.SqlTransaction, orderNo As Integer)
        ' Uses the same formula as the AddDeposit batch. For example, if 150 is held and a 50
        ' deposit is applied, the order's DepositAmount drops to 100.
        Using cmd As New SqlClient.SqlCommand("UPDATE dbo.CustomerRequest SET DepositAmount = (SELECT ISNULL(SUM(Amount),0) FROM dbo.CustomerRequestDeposit WHERE OrderNo=@OrderNo AND Status=0) WHERE ISNULL(OrderNo, ID)=@OrderNo", cn, tr)
            cmd.Parameters.AddWithValue("@OrderNo", orderNo)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>نتيجة إنهاء العربونات لما الأوردر يتلغي.</summary>
    Public Class DepositCloseResult
        ''' <summary>
        ''' Refunded and KeptAsCredit sum deposit amounts by outcome. Lines holds one text per
        ''' closed deposit, which is later logged.
        ''' </summary>
        Public Property Refunded As Decimal
        Public Property KeptAsCredit As Decimal
        Public Property Lines As New List(Of String)
    End Class

    ''' <summary>
    ''' بيقفل كل عربون محجوز لأوردر اتلغى: لو refund=True بيسجل صرف نقدية للعميل من درج نقطة البيع
    ''' (لازم الشيفت مفتوح)، وإلا بيرجع سطر بالسبب والعربون بيفضل رصيد دائن عند العميل.
    ''' لو refund=False بنسجّله رصيد دائن عنده (Status=KeptAsCredit) بدون حركة مالية.
    ''' </summary>
    Public Function CloseDepositsForCancelledOrder(connectionString As String, orderNo As Integer, refund As Boolean, userId As String) As DepositCloseResult
        Dim result As New DepositCloseResult
        ' Only held deposits of the order are closed. With none, the empty result is returned and
        ' no connection is opened.
        Dim deposits = GetHeldDepositsForOrder(connectionString, orderNo)
        If deposits.Count = 0 Then Return result

        ' The drawer is checked once, before the loop. If it fails, every deposit becomes credit
        ' with that reason; when refund is False, no check runs at all.
        Dim drawerReason As String = If(refund, ValidateDrawer(connectionString), "")
        Dim pointId As Integer : Dim pointName As String = ""
        GetDevicePosPoint(pointId, pointName)

        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            EnsureDepositSchema(cn)
            For Each dep In deposits
                Dim refundMovementId As Integer = 0
                ' The default reason covers the no-refund choice. The drawer reason stays in force
                ' unless a refund movement is actually saved.
                Dim failReason As String = If(refund, drawerReason, "بناءً على اختيارك")
                If refund AndAlso drawerReason = "" Then
                    ' The customer is looked up per deposit by its stored code. A customer that
                    ' can no longer be found leaves that deposit as credit.
                    Dim cust = FindCustomer(connectionString, dep.CustomerCode)
                    If cust Is Nothing Then
                        failReason = "العميل مش موجود"
                    Else
                        Dim req = BuildMovement("صرف", DepositRefundReason, False, cust, pointId, pointName,
                                                dep.Amount, ("رد عربون الأوردر " & CustomerRequestHelper.FormatRequestNo(orderNo) & " (" & dep.ReceiptNo & ")"), userId)
                        ' Each refund is its own finance movement. A failure on one deposit
                        ' records that failure's message and does not stop the rest.
                        Dim res = FinanceMovementHelper.SaveFinanceMovement(connectionString, req)
                        If res.Success Then
                            refundMovementId = res.MovementId
                        Else
                            failReason = res.Message
                        End If
                    End If
                End If
                Using cmd As New SqlClient.SqlCommand("UPDATE dbo.CustomerRequestDeposit SET Status=@Status, ClosedAt=GETDATE(), ClosedBy=@User, TrkClosedByEmployeeID=" & UserTrackingHelper.TrackActorSql("@User") & ", RefundMovementID=@Refund, Notes=@Notes WHERE ID=@ID AND Status=0", cn)
                    ' Refunded is chosen only when a movement id was obtained; every other path is
                    ' stored as KeptAsCredit with RefundMovementID set to NULL.
                    cmd.Parameters.AddWithValue("@Status", If(refundMovementId > 0, DepositRefunded, DepositKeptAsCredit))
                    cmd.Parameters.AddWithValue("@User", If(userId, ""))
                    cmd.Parameters.AddWithValue("@Refund", If(refundMovementId > 0, CType(refundMovementId, Object), DBNull.Value))
                    cmd.Parameters.AddWithValue("@Notes", If(refundMovementId > 0, "اترد بصرف نقدية " & FormatMovementNo(refundMovementId), "فضل رصيد دائن للعميل — " & failReason))
                    cmd.Parameters.AddWithValue("@ID", dep.ID)
                    cmd.ExecuteNonQuery()
                End Using
                ' For example, with deposits of 100 and 50, an open drawer and a failed second
                ' movement, the result is Refunded 100, KeptAsCredit 50 and two lines.
                If refundMovementId > 0 Then
                    result.Refunded += dep.Amount
                    result.Lines.Add(dep.Amount.ToString("0.00") & " — اترد للعميل: صرف نقدية " & FormatMovementNo(refundMovementId) & " من " & pointName)
                Else
                    result.KeptAsCredit += dep.Amount
                    result.Lines.Add(dep.Amount.ToString("0.00") & " — فضل رصيد دائن على حساب العميل (" & failReason & ")")
                End If
            Next
            ' The order total is refreshed once after the loop; with the held deposits closed, it
            ' normally becomes 0.
            RefreshOrderDepositAmount(cn, Nothing, orderNo)
            ' Every line is logged on every request row of the order: two rows and three deposits
            ' give six entries.
            For Each rid In GetOrderRequestIds(cn, Nothing, orderNo)
                For Each line In result.Lines
                    CustomerRequestHelper.LogCustomerRequest(cn, Nothing, rid, "العربون — إلغاء الطلب", userId, "شاشة طلبات العملاء", line)
                Next
            Next
        End Using
        Return result
    End Function

#End Region

End Module
