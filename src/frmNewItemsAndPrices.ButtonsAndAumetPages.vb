Imports System.Threading
Imports ClosedXML.Excel
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class frmNewItemsAndPrices
    Inherits DockContent

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabRadar = New System.Windows.Forms.TabPage()
        Me.radarView = New Microsoft.Web.WebView2.WinForms.WebView2()
        Me.browserToolbar = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.tabDrug = New System.Windows.Forms.TabPage()
        Me.drugView = New Microsoft.Web.WebView2.WinForms.WebView2()
        Me.drugToolbar = New System.Windows.Forms.Panel()
        Me.lblDrugStatus = New System.Windows.Forms.Label()
        Me.btnDrugRefresh = New System.Windows.Forms.Button()
        Me.tabOnline = New System.Windows.Forms.TabPage()
        Me.tabMarkt = New System.Windows.Forms.TabPage()
        Me.tabAumet = New System.Windows.Forms.TabPage()
        Me.tabMain.SuspendLayout()
        Me.tabRadar.SuspendLayout()
        CType(Me.radarView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.browserToolbar.SuspendLayout()
        Me.tabDrug.SuspendLayout()
        CType(Me.drugView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.drugToolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabRadar)
        Me.tabMain.Controls.Add(Me.tabDrug)
        Me.tabMain.Controls.Add(Me.tabOnline)
        Me.tabMain.Controls.Add(Me.tabMarkt)
        Me.tabMain.Controls.Add(Me.tabAumet)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.RightToLeftLayout = True
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(1100, 700)
        Me.tabMain.TabIndex = 0
        '
        'tabRadar
        '
        Me.tabRadar.Controls.Add(Me.radarView)
        Me.tabRadar.Controls.Add(Me.browserToolbar)
        Me.tabRadar.Location = New System.Drawing.Point(4, 30)
        Me.tabRadar.Name = "tabRadar"
        Me.tabRadar.Size = New System.Drawing.Size(1092, 666)
        Me.tabRadar.TabIndex = 0
        Me.tabRadar.Text = "رادار الأسعار"
        Me.tabRadar.UseVisualStyleBackColor = True
        '
        'radarView
        '
        Me.radarView.AllowExternalDrop = True
        Me.radarView.CreationProperties = Nothing
        Me.radarView.DefaultBackgroundColor = System.Drawing.Color.White
        Me.radarView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.radarView.Location = New System.Drawing.Point(0, 42)
        Me.radarView.Name = "radarView"
        Me.radarView.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.radarView.Size = New System.Drawing.Size(1092, 624)
        Me.radarView.TabIndex = 1
        Me.radarView.ZoomFactor = 1.0R
        '
        'browserToolbar
        '
        Me.browserToolbar.Controls.Add(Me.lblStatus)
        Me.browserToolbar.Controls.Add(Me.btnRefresh)
        Me.browserToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.browserToolbar.Location = New System.Drawing.Point(0, 0)
        Me.browserToolbar.Name = "browserToolbar"
        Me.browserToolbar.Size = New System.Drawing.Size(1092, 42)
        Me.browserToolbar.TabIndex = 2
        '
        'lblStatus
        '
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStatus.Location = New System.Drawing.Point(0, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(967, 42)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "رادار الأسعار"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnRefresh
        '
        Me.btnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnRefresh.Location = New System.Drawing.Point(967, 0)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(125, 42)
        Me.btnRefresh.TabIndex = 1
        Me.btnRefresh.Text = "إعادة تحميل"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'tabDrug
        '
        Me.tabDrug.Controls.Add(Me.drugView)
        Me.tabDrug.Controls.Add(Me.drugToolbar)
        Me.tabDrug.Location = New System.Drawing.Point(4, 30)
        Me.tabDrug.Name = "tabDrug"
        Me.tabDrug.Size = New System.Drawing.Size(1092, 666)
        Me.tabDrug.TabIndex = 1
        Me.tabDrug.Text = "drug"
        Me.tabDrug.UseVisualStyleBackColor = True
        '
        'drugView
        '
        Me.drugView.AllowExternalDrop = True
        Me.drugView.CreationProperties = Nothing
        Me.drugView.DefaultBackgroundColor = System.Drawing.Color.White
        Me.drugView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.drugView.Location = New System.Drawing.Point(0, 42)
        Me.drugView.Name = "drugView"
        Me.drugView.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.drugView.Size = New System.Drawing.Size(1092, 624)
        Me.drugView.TabIndex = 1
        Me.drugView.ZoomFactor = 1.0R
        '
        'drugToolbar
        '
        Me.drugToolbar.Controls.Add(Me.lblDrugStatus)
        Me.drugToolbar.Controls.Add(Me.btnDrugRefresh)
        Me.drugToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.drugToolbar.Location = New System.Drawing.Point(0, 0)
        Me.drugToolbar.Name = "drugToolbar"
        Me.drugToolbar.Size = New System.Drawing.Size(1092, 42)
        Me.drugToolbar.TabIndex = 2
        '
        'lblDrugStatus
        '
        Me.lblDrugStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDrugStatus.Location = New System.Drawing.Point(0, 0)
        Me.lblDrugStatus.Name = "lblDrugStatus"
        Me.lblDrugStatus.Size = New System.Drawing.Size(967, 42)
        Me.lblDrugStatus.TabIndex = 0
        Me.lblDrugStatus.Text = "Drug Eye"
        Me.lblDrugStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnDrugRefresh
        '
        Me.btnDrugRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnDrugRefresh.Location = New System.Drawing.Point(967, 0)
        Me.btnDrugRefresh.Name = "btnDrugRefresh"
        Me.btnDrugRefresh.Size = New System.Drawing.Size(125, 42)
        Me.btnDrugRefresh.TabIndex = 1
        Me.btnDrugRefresh.Text = "إعادة تحميل"
        Me.btnDrugRefresh.UseVisualStyleBackColor = True
        '
        'tabOnline
        '
        Me.tabOnline.Location = New System.Drawing.Point(4, 30)
        Me.tabOnline.Name = "tabOnline"
        Me.tabOnline.Size = New System.Drawing.Size(1092, 666)
        Me.tabOnline.TabIndex = 2
        Me.tabOnline.Text = "online"
        Me.tabOnline.UseVisualStyleBackColor = True
        '
        'tabMarkt
        '
        Me.tabMarkt.Location = New System.Drawing.Point(4, 30)
        Me.tabMarkt.Name = "tabMarkt"
        Me.tabMarkt.Size = New System.Drawing.Size(1092, 666)
        Me.tabMarkt.TabIndex = 3
        Me.tabMarkt.Text = "markt"
        Me.tabMarkt.UseVisualStyleBackColor = True
        '
        'tabAumet
        '
        Me.tabAumet.Location = New System.Drawing.Point(4, 30)
        Me.tabAumet.Name = "tabAumet"
        Me.tabAumet.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAumet.Size = New System.Drawing.Size(1092, 666)
        Me.tabAumet.TabIndex = 4
        Me.tabAumet.Text = "aumet"
        Me.tabAumet.UseVisualStyleBackColor = True
        '
        'frmNewItemsAndPrices
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 21.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 700)
        Me.Controls.Add(Me.tabMain)
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Name = "frmNewItemsAndPrices"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.TabText = "الاصناف والاسعار الجديدة"
        Me.Text = "الاصناف والاسعار الجديدة"
        Me.tabMain.ResumeLayout(False)
        Me.tabRadar.ResumeLayout(False)
        CType(Me.radarView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.browserToolbar.ResumeLayout(False)
        Me.tabDrug.ResumeLayout(False)
        CType(Me.drugView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.drugToolbar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Sub Cancel_Click()
        ' Both this handler and the one below cancel the same aumetCancellation; when it is
        ' Nothing the call is skipped.
        aumetCancellation?.Cancel()
    End Sub

    Private Sub CancelAumet_Click()
        aumetCancellation?.Cancel()
    End Sub

    Private Sub GoBack_Click()
        ' Does nothing while there is no current view or its CoreWebView2 has not finished
        ' initialising.
        CurrentAumetView()?.CoreWebView2?.GoBack()
    End Sub

    Private Sub ReloadAumetView_Click()
        CurrentAumetView()?.CoreWebView2?.Reload()
    End Sub

    Private Sub SaveAumetPage_Click()
        LoadAumetPage(CurrentAumetKey())
    End Sub

    ''' <summary>
    ''' Runs LoadAumetPage only while the aumet tab is the selected one.
    ''' </summary>
    Private Sub AumetTabSelected()
        ' Views are created lazily, only when the aumet tab is shown.
        If tabMain.SelectedTab Is tabAumet Then LoadAumetPage(CurrentAumetKey())
    End Sub

    ''' <summary>
    ''' Changed is reached through the type name, so the handler stays attached to it until this
    ''' removal runs.
    ''' </summary>
    Private Sub RemoveAumetHandler()
        RemoveHandler AumetWebSession.Changed, AddressOf ShowAumetSessionStatus
    End Sub

    ''' <summary>
    ''' Every finished navigation in any aumet view refreshes the session status.
    ''' </summary>
    Private Sub AumetNavigationCompleted(s As Object, args As CoreWebView2NavigationCompletedEventArgs)
        ShowAumetSessionStatus()
    End Sub

    Private Async Sub LoadAumetPage(key As String)
        Dim view As WebView2
        ' Builds each page only once per key. A key already in aumetWebViews means its view exists
        ' or is still loading, so repeated tab selections or saves do nothing.
        If Not IsDisposed AndAlso aumetWebTabs IsNot Nothing AndAlso Not aumetWebViews.ContainsKey(key) Then
            ' The tab is found by its Tag matching the key; with no matching tab the method ends
            ' without registering anything.
            Dim tab As TabPage = aumetWebTabs.TabPages.Cast(Of TabPage)().FirstOrDefault(Function(x As TabPage) x.Tag = key)
            If tab Is Nothing Then Return
            ' The link and prices tabs hold native panels rather than web views. They never enter
            ' aumetWebViews, so the empty-tab check is what stops a second panel being added.
            If key = "link" Then
                If tab.Controls.Count = 0 Then tab.Controls.Add(New AumetProductLinkPanel())
                Return
            End If
            If key = "prices" Then
                If tab.Controls.Count = 0 Then tab.Controls.Add(New AumetPriceChangesPanel())
                Return
            End If
            view = New WebView2() With {.Dock = DockStyle.Fill}
            ' The view is registered before the first Await, so a second call arriving during
            ' setup sees the key and does not create a duplicate view.
            aumetWebViews(key) = view
            tab.Controls.Add(view)
            Try
                aumetWebStatus.Text = "جاري فتح أوميت…"
                ' If this Await throws, the Catch below removes the view that was already
                ' registered and added.
                Dim environment As CoreWebView2Environment = Await EnsureAumetEnvironment()
                ' The form can close while awaiting; stop here rather than touch disposed
                ' controls.
                If IsDisposed Then Return
                Await view.EnsureCoreWebView2Async(environment)
                If IsDisposed Then Return
                ' WebResourceRequested fires only for URIs that match this filter.
                view.CoreWebView2.AddWebResourceRequestedFilter("*/api/*", CoreWebView2WebResourceContext.All)
                ' CaptureAumetRequest receives only the requests that pass the "/api/" filter
                ' added just above.
                AddHandler view.CoreWebView2.WebResourceRequested, AddressOf CaptureAumetRequest
                AddHandler view.CoreWebView2.NewWindowRequested,
                    Sub(sender As Object, args As CoreWebView2NewWindowRequestedEventArgs)
                        ' Marking the request handled suppresses the popup window and opens the
                        ' target in this same view instead.
                        args.Handled = True
                        view.CoreWebView2.Navigate(args.Uri)
                    End Sub
                AddHandler view.CoreWebView2.NavigationCompleted, AddressOf AumetNavigationCompleted
                ' AumetPageUrl returns "" when no page has been saved for this key, which selects
                ' the home page branch below.
                Dim pageUrl As String = AumetPageUrl(key)
                ' With no saved URL for this tab, open the home page and tell the user how to save
                ' one.
                If pageUrl = "" Then
                    pageUrl = AumetWebHome
                    aumetWebStatus.Text = $"افتح صفحة ""{tab.Text}"" من قايمة أوميت، وبعدين دوس ""حفظ الصفحة دي للتاب"" عشان تفتح عليها على طول."
                End If
                view.CoreWebView2.Navigate(pageUrl)
            Catch ex As Exception
                ' Removing the key lets a later selection retry from scratch.
                aumetWebViews.Remove(key)
                tab.Controls.Remove(view)
                ' The view is disposed as well as removed, so a retry always builds a fresh
                ' WebView2.
                view.Dispose()
                ' The form may have closed during the failed Await, so the status label is only
                ' touched while the form is still alive.
                If Not IsDisposed Then aumetWebStatus.Text = "تعذر فتح أوميت. تأكد من الإنترنت وتثبيت Microsoft Edge WebView2."
            End Try
        End If
    End Sub

    Private Sub codnaPrevious_Click()
        codnaPrevious.Enabled = False
        codnaNext.Enabled = False
    End Sub

    Private Sub ExportCodna_Click()
        Dim table As DataTable = TryCast(codnaGrid.DataSource, DataTable)
        ' Nothing is exported when the grid is not bound to a DataTable or the table is empty.
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return

        Using dialog As New SaveFileDialog()
            dialog.Filter = "Excel|*.xlsx"
            dialog.FileName = "Codna-Drug.xlsx"
            ' Cancelling the dialog leaves without writing any file.
            If dialog.ShowDialog() <> DialogResult.OK Then Return

            Try
                Using workbook As New XLWorkbook()
                    ' The worksheet is built from the DataTable's columns and rows under the sheet
                    ' name Codna.
                    workbook.Worksheets.Add(table, "Codna")
                    workbook.SaveAs(dialog.FileName)
                End Using
            Catch ex As Exception
                ' The error is shown with the exception text, and no file is written.
                MessageBox.Show("تعذر تصدير الملف: " & ex.Message)
            End Try
        End Using
    End Sub
End Class
