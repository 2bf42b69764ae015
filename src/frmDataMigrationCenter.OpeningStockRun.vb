' Runs the opening-stock step of the migration. It reads opening balance rows from the source,
' with a separate RX path that resolves the target warehouse name first. It then prepares the
' warehouse, stock-movement and ledger schemas in the target database and saves the rows. Loading
' and saving run through Task.Run while status and log updates stay on the form. An empty source
' or any skipped row ends the step with an exception instead of a completion status.
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports ClosedXML.Excel

Partial Public Class frmDataMigrationCenter
    Inherits Form

    Private Async Function ExecuteOpeningStockMigrationAsync() As Task
        lblStatusValue.Text = "جاري ترحيل أرصدة الأصناف"
        AppendLog("أرصدة الأصناف: بدء تحميل الرصيد الافتتاحي من قاعدة المصدر...", False)
        progressMigration.Style = ProgressBarStyle.Marquee

        ' These values are read on the UI thread before any Task.Run, so the background loader
        ' uses the captured copies rather than reading form state.
        Dim sourceConnectionString As String = BuildSourceConnectionString()
        Dim isProgram2Mode As Boolean = IsProgram2Selected
        Dim sourceRows As List(Of SourceOpeningStockMigrationRow)
        ' Progress created here posts each message back to the UI context, so the loader can call
        ' AppendLog safely from its worker thread.
        Dim progress As IProgress(Of String) = New Progress(Of String)(
            Sub(message)
                AppendLog(message, False)
            End Sub)
        If IsRxSelected Then
            Dim targetWarehouseName As String
            ' The warehouse name is awaited first because the RX row loader needs it as its
            ' argument.
            targetWarehouseName = Await Task.Run(Function() RxTargetWarehouseName())
            sourceRows = Await Task.Run(Function() RxLoadOpeningStockRows(targetWarehouseName))
            AppendLog("أرصدة الأصناف (RX): المخزن " & targetWarehouseName & "، والكميات اتحولت من العلبة للوحدة الصغرى.", False)
        Else
            sourceRows = Await Task.Run(Function() LoadSourceOpeningStockRows(sourceConnectionString, isProgram2Mode, progress))
        End If
        AppendLog("أرصدة الأصناف: تم تجهيز " & sourceRows.Count.ToString("N0", Globalization.CultureInfo.InvariantCulture) & " سطر رصيد افتتاحي من قاعدة المصدر.", False)
        If IsProgram2Selected Then
            AppendLog("أرصدة الأصناف: في البرنامج 2 يتم استيراد كل الأصناف من جدول Products حتى لو بدون رصيد، لكن يتم إنشاء حركة افتتاحية فقط للأصناف التي لها كمية فعلية.", False)
            AppendLog("أرصدة الأصناف: تُحوّل كميات البرنامج 2 من الوحدة الكبرى إلى الصغرى بمعامل كل صنف قبل حفظها في المخزون.", False)
        End If

        ' Zero rows aborts before any target schema work, so the completion status below is never
        ' set.
        If sourceRows.Count = 0 Then
            Throw New InvalidOperationException("لم يُعثر على أرصدة مخزون صالحة للنقل؛ لا يمكن افتراض أن المخزون صفر أو تشغيل المحاسبة تلقائيًا.")
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        ' Schema and seed steps run in this order before saving, and either failed Ensure check
        ' throws before any row is written.
        WarehouseHelper.EnsureWarehouseSchema(targetConnectionString)
        EnsureDefaultWarehouseSeed(targetConnectionString)
        If Not StockMovementHelper.EnsureStockMovementSchema(targetConnectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول حركات المخزون قبل ترحيل الرصيد الافتتاحي.")
        End If
        If Not FinanceMovementHelper.EnsureSupplierLedgerBookManualReferenceSchema(targetConnectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز جدول القيود قبل ترحيل الرصيد الافتتاحي.")
        End If

        AppendLog("أرصدة الأصناف: حفظ الحركات الافتتاحية والقيد في قاعدة الاستقبال...", False)
        Dim saveResult As (Inserted As Integer, Skipped As Integer) =
                   Await Task.Run(Function() SaveOpeningStockRows(sourceRows, targetConnectionString))

        ' Any skipped row raises an error, so the success logs below only run when Skipped is
        ' zero.
        If saveResult.Skipped > 0 Then
            Throw New InvalidOperationException("تم نقل جزء من المخزون؛ توجد أصناف غير مرتبطة. لن تبدأ المحاسبة قبل تصحيح النقل وإعادته.")
        End If

        AppendLog("أرصدة الأصناف: تم ترحيل " & saveResult.Inserted.ToString("N0", Globalization.CultureInfo.InvariantCulture) &
                  " حركة افتتاحية إلى StockMovement، وتم تخطي " & saveResult.Skipped.ToString("N0", Globalization.CultureInfo.InvariantCulture) &
                  " صف لعدم العثور على الصنف الهدف.", False)
        AppendLog("أرصدة الأصناف: تم كذلك إنشاء القيد الافتتاحي للمخزون في LedgerBook بقيمة تكلفة الرصيد المرحل.", False)
        AppendLog("أرصدة الأصناف: عند إعادة التحويل يتم استبدال حركات الرصيد الافتتاحي السابقة الخاصة بالتحويل، وليس إضافتها فوق القديم.", False)
        lblStatusValue.Text = "اكتمل ترحيل أرصدة الأصناف"
    End Function

End Class
