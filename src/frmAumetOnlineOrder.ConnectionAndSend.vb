' Connects this form to the online ordering service, loads the pharmacy profile and its
' distributors, and submits the bulk order. Each button handler ignores clicks while `_isBusy` is
' set, turns on the busy state, and runs `LoadProfileAsync` first so a bearer token and pharmacy
' id exist before any other call. State is shared through `_settings`, `_bearerToken` and the
' `lblPharmacyIdValue` label, which carries the pharmacy id between steps. Exceptions reach the
' handlers, which show them in the status log and a message box.
Imports System.Globalization

Partial Public Class frmAumetOnlineOrder
    Inherits Form

    ''' <summary>
    ''' Returns False only when authentication fails; service errors from the profile call propagate
    ''' as exceptions to the calling handler.
    ''' </summary>
    Private Async Function LoadProfileAsync() As Task(Of Boolean)
        ' Ensure Bearer token is loaded
        If Not Await EnsureAuthenticatedAsync() Then
            Return False
        End If

        AppendStatus("جاري تحميل بيانات الصيدلية...")
        Dim profile = Await AumetOnlineOrderService.GetProfileAsync(_settings, _bearerToken)
        ' VB string comparison treats Nothing as "", so a missing or empty profile value leaves
        ' the existing textbox text unchanged.
        If profile.PharmacyName <> "" Then txtPharmacyName.Text = profile.PharmacyName
        If profile.PharmacySerial <> "" Then txtPharmacySerial.Text = profile.PharmacySerial
        If profile.Mobile <> "" Then txtMobile.Text = NormalizeMobileForCountry(profile.Mobile, _settings.CountryId)

        ' Pharmacy Id comes from the profile, otherwise from stored settings
        Dim pharmacyId As Integer = 0
        ' The profile id wins over the stored id; when both are zero the label keeps whatever text
        ' it already had.
        If profile.PharmacyId > 0 Then
            pharmacyId = profile.PharmacyId
        ElseIf _settings IsNot Nothing AndAlso _settings.PharmacyId > 0 Then
            pharmacyId = _settings.PharmacyId
        End If
        If pharmacyId > 0 Then lblPharmacyIdValue.Text = pharmacyId.ToString()

        ' Store pharmacy id in settings (normalized mobile) and persist
        _settings = BuildSettingsFromUi()
        _settings.PharmacyId = CInt(Val(lblPharmacyIdValue.Text))
        AumetOnlineOrderService.SaveSettings(_settings)

        AppendStatus("تم تحميل بيانات الصيدلية بنجاح.")
        Return True
    End Function

    Private Async Function LoadDistributorsAsync() As Task
        If Not Await LoadProfileAsync() Then Return

        ' Reads back the id that `LoadProfileAsync` just wrote to the label.
        Dim pharmacyId As Integer = CInt(Val(lblPharmacyIdValue.Text))
        If pharmacyId <= 0 Then
            Throw New Exception("تعذر تحديد Pharmacy Id من بيانات الصيدلية.")
        End If

        AppendStatus("جاري تحميل المخازن/الموزعين المتاحين...")
        Dim distributors = Await AumetOnlineOrderService.GetDistributorsWithFallbackAsync(_settings, pharmacyId, _bearerToken)

        ' Persist Pharmacy Id once decided
        If _settings IsNot Nothing AndAlso _settings.PharmacyId > 0 Then
            lblPharmacyIdValue.Text = _settings.PharmacyId.ToString()
            AumetOnlineOrderService.SaveSettings(_settings)
        End If

        ' Columns are filled in grid order, starting with an unchecked selection box; numbers use
        ' invariant two-decimal text, e.g. 12.5 becomes "12.50".
        dgvDistributors.Rows.Clear()
        For Each dist In distributors
            dgvDistributors.Rows.Add(
                False,
                dist.DistributorId.ToString(),
                dist.DistributorName,
                dist.CityName,
                dist.CoverageAreas,
                dist.MinOrderValue.ToString("0.00", CultureInfo.InvariantCulture),
                dist.AverageRate.ToString("0.00", CultureInfo.InvariantCulture),
                dist.PartnerDiscount.ToString("0.00", CultureInfo.InvariantCulture),
                dist.PriorityScore.ToString("0.00", CultureInfo.InvariantCulture)
            )
        Next

        AppendStatus("تم تحميل " & distributors.Count.ToString() & " موزع/مخزن.")
    End Function

    Private Async Sub btnConnectApi_Click(sender As Object, e As EventArgs) Handles btnConnectApi.Click
        If _isBusy Then Exit Sub
        Try
            SetBusyState(True)
            ' Ensure re-login
            _bearerToken = ""
            ' Exit Try skips the success message, but Finally still clears the busy state.
            If Not Await LoadProfileAsync() Then Exit Try
            MessageBox.Show("تم الاتصال وتحميل بيانات الصيدلية.", "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            AppendStatus("خطأ: " & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetBusyState(False)
        End Try
    End Sub

    Private Async Sub btnLoadDistributors_Click(sender As Object, e As EventArgs) Handles btnLoadDistributors.Click
        If _isBusy Then Exit Sub
        Try
            SetBusyState(True)
            Await LoadDistributorsAsync()
        Catch ex As Exception
            AppendStatus("خطأ أثناء تحميل المخازن: " & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetBusyState(False)
        End Try
    End Sub

    Private Async Sub btnSendOrder_Click(sender As Object, e As EventArgs) Handles btnSendOrder.Click
        If _isBusy Then Exit Sub
        ' An empty product list returns before the busy state is set, so nothing needs resetting.
        If _products.Count = 0 Then
            MessageBox.Show("لا توجد أصناف محددة لإرسالها.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            SetBusyState(True)
            ' Committing a pending cell edit lets `UpdateProductQuantitiesFromGrid` read the value
            ' the user just typed.
            If dgvProducts.IsCurrentCellInEditMode Then dgvProducts.EndEdit()
            If Not UpdateProductQuantitiesFromGrid() Then Exit Try

            If Not Await LoadProfileAsync() Then Exit Try

            Dim pharmacyId As Integer = 0
            ' The order here is settings first, then label, the reverse of `LoadProfileAsync`;
            ' that method has just saved the label's id into settings, so the two normally agree.
            If _settings IsNot Nothing AndAlso _settings.PharmacyId > 0 Then
                pharmacyId = _settings.PharmacyId
            Else
                pharmacyId = CInt(Val(lblPharmacyIdValue.Text))
            End If
            If pharmacyId <= 0 Then
                Throw New Exception("تعذر تحديد Pharmacy Id قبل إرسال الطلب.")
            End If

            Dim selectedDistributorIds = GetSelectedDistributorIds()

            ' Start fresh for each order
            txtRequestBody.Text = ""

            AppendStatus("جاري إرسال الطلب الأون لاين...")
            ' The request JSON is shown even when the submission fails.
            Dim result = Await AumetOnlineOrderService.SubmitBulkOrderAsync(_settings, _products, pharmacyId, selectedDistributorIds, _bearerToken)
            txtRequestBody.Text = result.RequestJson
            AppendStatus(result.Message)
            If result.RawJson <> "" Then AppendStatus(result.RawJson)

            ' A tracking entry is recorded for both successful and failed results, but not when
            ' the submission throws.
            AddOrderTrackingEntry(result, pharmacyId, selectedDistributorIds)

            If result.Success Then
                MessageBox.Show(result.Message, "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(result.Message, "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            AppendStatus("خطأ أثناء إرسال الطلب: " & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetBusyState(False)
        End Try
    End Sub
End Class
