''' <summary>
''' The marketplace's public-price changes recorded in the local catalogue (aumet-catalog.sqlite),
''' for a chosen period: old and new price, the change, the pharmacy price and the distributor.
''' </summary>
Public Class AumetPriceChangesPanel
    Inherits UserControl

    Private Const CountryId As Integer = 32
    ''' <summary>
    ''' The period starts a week before today, and dateTo starts on today's date.
    ''' </summary>
    Private ReadOnly dateFrom As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 110, .Value = Date.Today.AddDays(-7)}
    Private ReadOnly dateTo As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 110}
    Private ReadOnly btnShow As New Button() With {.Text = "عرض", .Width = 70, .Height = 27}
    Private ReadOnly grid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .BackgroundColor = Color.White}
    Private ReadOnly lblStatus As New Label() With {.Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleRight, .ForeColor = Color.DimGray}

    Public Sub New()
        Me.Dock = DockStyle.Fill
        Me.RightToLeft = RightToLeft.Yes
        Me.Font = New Font("Tahoma", 9.0!)
        Dim toolbar As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(4, 3, 4, 2), .BackColor = Color.WhiteSmoke}
        toolbar.Controls.Add(New Label() With {.Text = "من", .AutoSize = True, .Margin = New Padding(4, 7, 2, 0)})
        toolbar.Controls.Add(dateFrom)
        toolbar.Controls.Add(New Label() With {.Text = "إلى", .AutoSize = True, .Margin = New Padding(8, 7, 2, 0)})
        toolbar.Controls.Add(dateTo)
        toolbar.Controls.Add(btnShow)
        Me.Controls.Add(grid)
        Me.Controls.Add(toolbar)
        Me.Controls.Add(lblStatus)
        ' Both handlers discard the returned task. Errors are caught and shown inside
        ' ShowChangesAsync.
        AddHandler btnShow.Click, Sub() ShowChangesAsync()
        AddHandler Me.Load, Sub() ShowChangesAsync()
    End Sub

    ''' <summary>Reads the changes of the chosen days (the end day included) off the UI thread.</summary>
    Public Async Function ShowChangesAsync() As Task
        ' The day after the end date is passed as the upper bound so the whole end day is covered.
        ' For example, an end date of the 7th passes midnight at the start of the 8th.
        Dim fromLocal = dateFrom.Value.Date, toLocal = dateTo.Value.Date.AddDays(1)
        ' The button stays disabled while a read is running, so reads cannot overlap. Finally
        ' turns it back on.
        btnShow.Enabled = False
        lblStatus.Text = "جاري قراءة تغييرات الأسعار…"
        Try
            Dim info As String = ""
            Dim changes = Await Task.Run(Function()
                                             Using store = AumetCatalogStore.OpenShared(AumetCatalogStore.DefaultDatabasePath(), 60)
                                                 ' The first full scan of price history runs only
                                                 ' when the store reports it is needed. It runs on
                                                 ' the background thread so the window stays
                                                 ' responsive.
                                                 If store.PriceHistoryNeedsFirstScan(CountryId) Then store.PreparePriceHistory(CountryId)
                                                 ' info is set inside the lambda and read after the
                                                 ' Await, once the task has finished.
                                                 info = store.PriceTrackingInfo(CountryId)
                                                 Return store.PriceChanges(CountryId, fromLocal, toLocal)
                                             End Using
                                         End Function)
            ' If the panel was closed during the read, its controls are left untouched.
            If IsDisposed Then Return
            Dim table As New DataTable()
            For Each column In {"التاريخ", "الصنف", "الاسم الإنجليزي", "الباركود", "الموزع"}
                table.Columns.Add(column, GetType(String))
            Next
            For Each column In {"السعر القديم", "السعر الجديد", "التغيير %", "سعر الصيدلية قبل", "سعر الصيدلية بعد"}
                table.Columns.Add(column, GetType(Decimal))
            Next
            For Each c In changes
                ' The product column falls back to the English name when the Arabic name is blank.
                table.Rows.Add(c.ObservedAt.ToString("yyyy-MM-dd HH:mm"), If(c.NameAr <> "", c.NameAr, c.NameEn), c.NameEn, c.Barcode, c.Distributor,
                               c.OldPrice, c.NewPrice, c.ChangePercent,
                               If(c.OldPharmacyPrice.HasValue, CObj(c.OldPharmacyPrice.Value), DBNull.Value),
                               If(c.NewPharmacyPrice.HasValue, CObj(c.NewPharmacyPrice.Value), DBNull.Value))
            Next
            grid.DataSource = table
            lblStatus.Text = $"{changes.Count:N0} تغيير في الفترة · {info}"
        Catch ex As Exception
            ' Any failure, including one from the background read, is shown in the status line and
            ' nothing is thrown.
            If Not IsDisposed Then lblStatus.Text = "تعذر قراءة تغييرات الأسعار: " & ex.Message
        Finally
            If Not IsDisposed Then btnShow.Enabled = True
        End Try
    End Function
End Class
