' Binds Crystal Reports in this viewer form to the SQL Server connection in ModCS.cs and
' optionally replaces the viewer's print button with a fixed-copy receipt button. On load, the
' form pushes logon info into the report already assigned to the viewer and its subreports, then
' refreshes the viewer. PrepareReportDocument is shared, so callers can apply the same logon to a
' report before showing it. On close, the viewer is detached and the report is closed and
' disposed.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Public Class frmReport

#Region "Variables"
    ' ===================== VARIABLES =====================
    Private _receiptCopies As Integer = 1
    Private _receiptPrintButton As Button
#End Region

#Region "Receipt Printing"
    Public Sub ConfigureReceiptPrinting(ByVal copies As Integer)
        ' Clamps the request, so 0 becomes 1 and 150 becomes 99.
        _receiptCopies = Math.Max(1, Math.Min(99, copies))
        CrystalReportViewer1.ShowPrintButton = False
        ' The button is created only on the first call; later calls only update the copy count and
        ' caption.
        If _receiptPrintButton Is Nothing Then
            _receiptPrintButton = New Button() With {
                .Dock = DockStyle.Top,
                .Height = 38
            }
            AddHandler _receiptPrintButton.Click, AddressOf PrintConfiguredReceipt
            Me.Controls.Add(_receiptPrintButton)
            _receiptPrintButton.BringToFront()
            ' Moves the viewer below the 38-pixel button; Math.Max keeps the height at least 1 on
            ' a tiny form.
            CrystalReportViewer1.Top = _receiptPrintButton.Height
            CrystalReportViewer1.Height = Math.Max(1, Me.ClientSize.Height - _receiptPrintButton.Height)
        End If
        _receiptPrintButton.Text = "طباعة الريسيت — عدد النسخ: " & _receiptCopies.ToString()
    End Sub

    Private Sub PrintConfiguredReceipt(ByVal sender As Object, ByVal e As EventArgs)
        ' With no ReportDocument loaded, a click does nothing.
        Dim report = TryCast(CrystalReportViewer1.ReportSource, ReportDocument)
        If report Is Nothing Then
            Return
        End If

        Try
            Using dialog As New PrintDialog()
                dialog.UseEXDialog = True
                dialog.AllowSomePages = False
                dialog.AllowSelection = False
                If Not String.IsNullOrWhiteSpace(report.PrintOptions.PrinterName) Then
                    dialog.PrinterSettings.PrinterName = report.PrintOptions.PrinterName
                End If
                ' The cast cannot overflow because the count was clamped to 99.
                dialog.PrinterSettings.Copies = CShort(_receiptCopies)
                If dialog.ShowDialog(Me) <> DialogResult.OK Then
                    Return
                End If

                ' The printer chosen in the dialog is written back to the report, and the dialog's
                ' copies and collation are used, so the user may override the preset count. Start
                ' and end pages of 0 print the whole report.
                report.PrintOptions.PrinterName = dialog.PrinterSettings.PrinterName
                report.PrintToPrinter(dialog.PrinterSettings.Copies, dialog.PrinterSettings.Collate, 0, 0)
            End Using
        Catch ex As Exception
            ' Any print failure is shown to the user instead of propagating out of the click
            ' handler.
            MessageBox.Show("تعذر طباعة الريسيت: " & ex.Message, "الطباعة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Form Events"

    ' ================= Form_Load =================
    Public Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub frmReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CrystalReportViewer1.ReuseParameterValuesOnRefresh = True
        ApplyDatabaseLoginToCurrentReport()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        CleanupReportResources()
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' The report is captured before the viewer is detached. Each step has its own Try, so a
    ''' failure in one step does not skip closing or disposing the report.
    ''' </summary>
    Private Sub CleanupReportResources()
        Dim report = TryCast(CrystalReportViewer1.ReportSource, ReportDocument)
        Try
            CrystalReportViewer1.ReportSource = Nothing
        Catch
        End Try
        Try
            CrystalReportViewer1.ActiveViewIndex = -1
        Catch
        End Try
        If report IsNot Nothing Then
            Try
                report.Close()
            Catch
            End Try
            Try
                report.Dispose()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Login and refresh errors are swallowed, so the form still opens and shows whatever the
    ''' viewer can render.
    ''' </summary>
    Private Sub ApplyDatabaseLoginToCurrentReport()
        Dim report = TryCast(CrystalReportViewer1.ReportSource, ReportDocument)
        If report Is Nothing Then
            Return
        End If
        Try
            PrepareReportDocument(report)
        Catch
        End Try
        Try
            CrystalReportViewer1.Refresh()
        Catch
        End Try
    End Sub

    Public Shared Sub PrepareReportDocument(ByVal report As ReportDocument)
        If report Is Nothing Then Return
        ApplyDatabaseLogin(report)
    End Sub

    Private Shared Sub ApplyDatabaseLogin(ByVal report As ReportDocument)
        ' With no connection string, tables keep the logon stored in the report.
        If String.IsNullOrWhiteSpace(ModCS.cs) Then
            Return
        End If

        Dim builder As New SqlConnectionStringBuilder(ModCS.cs)
        Dim connectionInfo As New ConnectionInfo()
        connectionInfo.ServerName = builder.DataSource
        connectionInfo.DatabaseName = builder.InitialCatalog
        connectionInfo.IntegratedSecurity = builder.IntegratedSecurity
        ' Under integrated security, the user and password are blanked rather than copied.
        connectionInfo.UserID = If(builder.IntegratedSecurity, "", builder.UserID)
        connectionInfo.Password = If(builder.IntegratedSecurity, "", builder.Password)

        ApplyConnectionInfo(report.Database.Tables, connectionInfo)

        ' Subreports get the same connection info, because they have their own table collections.
        For Each subreport As ReportDocument In report.Subreports
            ApplyConnectionInfo(subreport.Database.Tables, connectionInfo)
        Next
    End Sub

    Private Shared Sub ApplyConnectionInfo(ByVal tables As Tables, ByVal connectionInfo As ConnectionInfo)
        For Each table As Table In tables
            ' جداول الـ DataSet (النسخ المحلية DataT* / SD_Main وغيرها) بصيغة "DataSet1.xsd" —
            ' لا تعدّل عليها connectionInfo (ستفشل DatabaseServer = "DataSet1.xsd").
            If IsDataSetBackedTable(table) Then
                Continue For
            End If

            Dim tableLogOnInfo As TableLogOnInfo = table.LogOnInfo
            tableLogOnInfo.ConnectionInfo = connectionInfo
            table.ApplyLogOnInfo(tableLogOnInfo)

            ' Keeps only the last dotted part without brackets, so "Shop.dbo.[Orders]" becomes
            ' "Orders".
            Dim locationParts As String() = table.Location.Split("."c)
            If locationParts.Length > 0 Then
                table.Location = locationParts(locationParts.Length - 1).Trim("["c, "]"c)
            End If
        Next
    End Sub

    ' True إذا كان DatabaseServer يحتوي على "dataset" (اسم ملف DataSet)
    Private Shared Function IsDataSetBackedTable(ByVal table As Table) As Boolean
        If table Is Nothing Then Return False
        Dim serverName = ""
        Try
            ' Any error reading the logon info leaves the name empty, so the table is treated as a
            ' database table.
            serverName = If(table.LogOnInfo.ConnectionInfo.ServerName, "").Trim()
        Catch
        End Try
        If serverName = "" Then Return False
        Return serverName.IndexOf("dataset", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

#End Region

End Class
