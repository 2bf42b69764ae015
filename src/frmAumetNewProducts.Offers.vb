Option Strict On
Option Explicit On
Option Infer Off

Imports System.Threading

Partial Public Class frmAumetNewProducts

    ''' <summary>
    ''' Reads the live offers of the given catalogue products from the marketplace, one product at
    ''' a time, and shows each as it arrives. A product whose lookup fails keeps its error; the
    ''' button stops the fetch while it runs.
    ''' </summary>
    Private Async Function FetchOffersAsync(ids As List(Of String)) As Task
        If cts IsNot Nothing Then Return
        cts = New CancellationTokenSource()
        Dim ct As CancellationToken = cts.Token
        Dim caption As String = btnOffers.Text
        btnOffers.Text = "إيقاف"
        Try
            Dim session As AumetWebSession = AumetWebSession.Load()
            If Not session.IsReadyForPrices Then
                Throw New AumetNativeException("no_session", "افتح أوميت من شاشة الأصناف والأسعار ودوس ""تعرّف على صيدليتي"" الأول.")
            End If
            Using client As AumetNativeClient = Await AumetNativeClient.ConnectAsync(ct)
                For i As Integer = 0 To ids.Count - 1
                    ct.ThrowIfCancellationRequested()
                    lblStatus.Text = String.Format("جاري جلب أسعار الموزعين {0:N0} من {1:N0}…", i + 1, ids.Count)
                    Try
                        offersByProduct(ids(i)) = AumetMatchEngine.UsableOffers(Await client.OffersAsync(ids(i), session.PharmacyId, session.CoverageArea, ct))
                        offerErrors.Remove(ids(i))
                    Catch ex As AumetNativeException
                        offerErrors(ids(i)) = ex.Message
                    End Try
                    ShowOffers(ids(i))
                Next
            End Using
            If Not IsDisposed Then lblStatus.Text = String.Format("خلص جلب أسعار {0:N0} صنف.", ids.Count)
        Catch ex As OperationCanceledException
            If Not IsDisposed Then lblStatus.Text = "اتوقف جلب الأسعار."
        Catch ex As Exception
            If Not IsDisposed Then lblStatus.Text = ex.Message
        Finally
            cts.Dispose()
            cts = Nothing
            If Not IsDisposed Then btnOffers.Text = caption
        End Try
    End Function

End Class
