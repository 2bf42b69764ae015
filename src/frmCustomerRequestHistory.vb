''' <summary>
''' Fills a log grid with one row per history record of a customer request, colours each row by
''' keywords in its action text, and notes in the subtitle when the request has no records.
''' </summary>
Public Class frmCustomerRequestHistory

    ' يعرض خطوات متابعة طلب معين بترتيب زمني
    Public Sub LoadHistory(ByVal requestId As Integer, ByVal caption As String)
        lblTitle.Text = "سجل الطلب " & CustomerRequestHelper.FormatRequestNo(requestId)
        lblSubtitle.Text = caption
        ' Cleared first so loading another request replaces the old rows instead of appending to
        ' them.
        dgvLog.Rows.Clear()
        Try
            Dim dt As DataTable = CustomerRequestHelper.LoadCustomerRequestHistory(ModCS.cs, requestId)
            For Each r As DataRow In dt.Rows
                ' Rows.Add returns the new row's index, which is used below to colour that row.
                Dim idx As Integer = dgvLog.Rows.Add(Convert.ToDateTime(r("LoggedAt")).ToString("dd/MM/yyyy hh:mm tt"), _
                                                     r("Action").ToString(), r("UserName").ToString(), _
                                                     r("DeviceName").ToString(), r("Source").ToString(), _
                                                     r("Details").ToString())
                Dim act As String = r("Action").ToString()
                ' The first matching branch wins, so text with both failure and delivery words
                ' shows red. Unmatched actions keep the default colour.
                If act.Contains("فشل") OrElse act.Contains("إلغاء") Then
                    dgvLog.Rows(idx).DefaultCellStyle.ForeColor = Color.Firebrick
                ElseIf act.Contains("وصل") Then
                    dgvLog.Rows(idx).DefaultCellStyle.ForeColor = Color.RoyalBlue
                ElseIf act.Contains("إبلاغ") OrElse act.Contains("تسليم") Then
                    dgvLog.Rows(idx).DefaultCellStyle.ForeColor = Color.SeaGreen
                End If
            Next
            ' The subtitle was reset from the caption above, so repeated loads don't stack this
            ' note.
            If dt.Rows.Count = 0 Then
                lblSubtitle.Text &= " — مفيش خطوات متسجلة (الطلب اتعمل قبل إضافة السجل)"
            End If
        Catch ex As Exception
            ' Rows added before an error stay in the grid.
            MessageBox.Show(ex.Message, "سجل الطلب", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
