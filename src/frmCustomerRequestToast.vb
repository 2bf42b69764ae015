Public Class frmCustomerRequestToast
    Public Property OpenRequests As System.Action

    ''' <summary>
    ''' True so the notice appears without taking focus from the window the user is typing in.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>عرض ردود العملاء على رسائل الوصول — كل الأسامي اللي بعتوا "تمام" مع بعض.</summary>
    Public Sub ShowReplies(result As CustomerRequestHelper.ReplyCheckResult)
        Dim lines As New List(Of String)
        If result.Confirmations.Count > 0 Then
            lblTitle.Text = "✅ عميل أكّد — جهّز الأوردر"
            pnlHeader.BackColor = Color.DarkOrange
            lines.AddRange(result.Confirmations.Take(3))
        Else
            lblTitle.Text = "💬 عميل رد على رسالة الوصول"
            pnlHeader.BackColor = Color.SteelBlue
        End If
        ' The body holds at most three names, confirmations first. With 2 confirmations and 5
        ' questions it shows 2 + 1, and the count below gives 7 − 3 = 4 more.
        lines.AddRange(result.Questions.Take(3 - Math.Min(3, lines.Count)))
        Dim more = result.Confirmations.Count + result.Questions.Count - lines.Count
        If more > 0 Then lines.Add("و " & more.ToString() & " كمان...")
        lblBody.Text = String.Join(vbCrLf, lines)

        Dim r = Screen.PrimaryScreen.WorkingArea
        ' Bottom-right of the working area, which leaves out the taskbar, with a 16 px margin. On
        ' a 1920-wide area the left edge is 1920 − 420 − 16 = 1484.
        Me.Location = New Point(r.Right - Me.Width - 16, r.Bottom - Me.Height - 16)
        tmrClose.Start()
        Me.Show()
    End Sub

    ''' <summary>تنبيه عميل عنده طلب وصل بعد توريد — زرار يفتح قائمة الطلبات.</summary>
    Public Sub ShowCustomerReady(customerName As String, items As IEnumerable(Of String),
                                 buttonText As String, owner As Form)
        lblTitle.Text = "📦 " & customerName & " عنده طلب وصل"
        ' Royal blue = "كلّمه" (عميل عنده طلب وصل) — مختلف عن لون رد العملاء البرتقالي.
        pnlHeader.BackColor = Color.RoyalBlue
        Dim its = items.ToList()
        ' Four items at most. With 6 items it shows 4 plus "2 more".
        lblBody.Text = String.Join(vbCrLf, its.Take(4)) &
            If(its.Count > 4, vbCrLf & "و " & (its.Count - 4).ToString() & " كمان...", "")
        btnOpen.Text = buttonText
        tmrClose.Interval = 25000

        ' Uses the monitor the owner is on, not the primary screen.
        Dim r = Screen.FromControl(owner).WorkingArea
        Me.Location = New Point(r.Right - Me.Width - 16, r.Bottom - Me.Height - 16)
        tmrClose.Start()
        Me.Show(owner)
    End Sub

    ''' <summary>تنبيه إن النسخ الاحتياطي التلقائي مش شغال.
    ''' لون أحمر غامق عشان يبيّن إنه مش تأكيد عادي — خطر حقيقي على الداتا.</summary>
    Public Sub ShowBackupWarning(text As String, buttonText As String, owner As Form)
        lblTitle.Text = "تنبيه: النسخ الاحتياطي مش شغال"
        pnlHeader.BackColor = Color.Firebrick
        lblBody.Text = text
        lblBody.ForeColor = Color.DarkRed
        btnOpen.Text = buttonText
        Dim r = Screen.FromControl(owner).WorkingArea
        Me.Location = New Point(r.Right - Me.Width - 16, r.Bottom - Me.Height - 16)
        ' No timer is started here, so the warning stays until a button closes it.
        Me.Show(owner)
    End Sub

    ''' <summary>تنبيه — أوردر واتساب اتسجل لزبون. التوست مش بيسرق الفوكس،
    ''' وزر "فتح" فيه يفتح الطلبات لو المستخدم عايز يبص على الأوردر.</summary>
    Public Sub ShowWhatsAppOrder(customerName As String, lines As IEnumerable(Of String),
                                 buttonText As String)
        lblTitle.Text = "📦 أوردر واتساب — " & customerName
        pnlHeader.BackColor = Color.FromArgb(&H25, &HA0, &H5A) ' اخضر واتساب
        Dim its = lines.ToList()
        lblBody.Text = String.Join(vbCrLf, its.Take(5)) &
            If(its.Count > 5, vbCrLf & "و " & (its.Count - 5).ToString() & " كمان...", "")
        btnOpen.Text = buttonText
        tmrClose.Interval = 60000
        Dim r = Screen.PrimaryScreen.WorkingArea
        Me.Location = New Point(r.Right - Me.Width - 16, r.Bottom - Me.Height - 16)
        tmrClose.Start()
        Me.Show()
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click, lblBody.Click
        ' Stopped first, so a tick cannot close the form while OpenRequests runs.
        tmrClose.Stop()
        OpenRequests?.Invoke()
        Me.Close()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub tmrClose_Tick(sender As Object, e As EventArgs) Handles tmrClose.Tick
        tmrClose.Stop()
        Me.Close()
    End Sub
End Class
