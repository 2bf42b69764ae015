' Manages this application's license on a Windows PC: it keeps a signed license token plus support
' and check-time fields in a JSON state file, binds the token to a hash of the motherboard and
' disk serials read through WMI, and talks to one built-in HTTPS license server to register,
' recover, and periodically re-check. Startup and login go through EnsureStartupLicense or
' EnsureLoginLicenseSilent, which resolve foreign-device state, try silent recovery, fall back to
' the activation form, then enforce expiry and the offline lease. Every read of license data goes
' through ReadLocalLicenseState and every change is a read-modify-write through
' WriteLocalLicenseState, both serialized on LicenseStateGate. A token counts only after
' TryParseAndVerifyToken checks its RSA signature, fields, time window and device hash.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Management
Imports System.Net
Imports System.Net.Http
Imports System.Security.Authentication
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

Public NotInheritable Class LicenseService
    ''' <summary>
    ''' Must equal the programName inside every signed token or TryParseAndVerifyToken rejects it;
    ''' it is also the folder name under LocalApplicationData and the AppName sent to the server.
    ''' </summary>
    Private Const LicenseProgramName As String = "TorreVel"
    ''' <summary>
    ''' Days after a token's issue time at which IsOnlineCheckDue starts asking for a server check,
    ''' even if the offline lease runs longer.
    ''' </summary>
    Private Const OnlineCheckIntervalDays As Integer = 7
    ''' <summary>
    ''' All members are Shared; the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Local State"
    ''' <summary>
    ''' Per-user primary location of the state file; WriteLocalLicenseState always writes here,
    ''' never to the startup-folder copy.
    ''' </summary>
    Private Shared Function LicenseStatePath() As String
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), LicenseProgramName, "Licensing", "license.state.json")
    End Function

    ''' <summary>
    ''' Set once a state file in the program folder was found to belong to another device; from then
    ''' on ReadLocalLicenseState stops looking in the program folder, and
    ''' ResolveActivationFromOtherDevice uses it to explain why activation is needed.
    ''' </summary>
    Public Shared Property ForeignFolderActivationRemoved As Boolean

    ''' <summary>
    ''' Secondary state file next to the executable, read only when the per-user file is absent, so
    ''' a folder copied from another machine brings its state along.
    ''' </summary>
    Private Shared Function FolderLicenseStatePath() As String
        Return IO.Path.Combine(Windows.Forms.Application.StartupPath, "license.state.json")
    End Function

    ''' <summary>
    ''' Decides whether a program-folder state belongs to this PC by rebuilding the device hash from
    ''' the local board serial and a disk chosen with the state's own DeviceDiskSerial as a hint,
    ''' then fully verifying the stored token against that hash. A blank token or any exception
    ''' counts as foreign.
    ''' </summary>
    Private Shared Function IsFolderStateForThisDevice(ByVal state As LocalLicenseState) As Boolean
        Try
            Dim tok As String = If(state.LicenseToken, "").Trim()
            If tok = "" Then Return False
            Dim localBoard As String = GetBaseBoardSerial()
            Dim localDisk As String = SelectDeviceDiskSerial(GetDiskSerialCandidates(), state.DeviceDiskSerial, tok, localBoard)
            Dim expU As DateTime
            Return TryParseAndVerifyToken(tok, Nothing, expU, DeviceHash("", localBoard, localDisk))
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Renames the foreign file with a local timestamp suffix instead of deleting it. The flag is
    ''' set before the rename, so even if the move fails the folder file is skipped on later reads.
    ''' </summary>
    Private Shared Sub SetAsideForeignFolderState(ByVal folderPath As String)
        LicenseService.ForeignFolderActivationRemoved = True
        Try
            Dim setAsidePath As String = folderPath & ".other-device-" & DateTime.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)
            System.IO.File.Move(folderPath, setAsidePath)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Entropy passed to DPAPI when unprotecting the token held in application settings; the same
    ''' bytes must be used as when it was protected, or Unprotect throws and the token reads as
    ''' blank.
    ''' </summary>
    Private Shared ReadOnly DpapiEntropy As Byte() = Encoding.UTF8.GetBytes("Sales_and_Inventory_System.LicenseToken.v1")
    ''' <summary>
    ''' One lock guards both the cached device hash and the cached disk serial list, so
    ''' ClearStoredLicenseState can reset them together.
    ''' </summary>
    Private Shared ReadOnly LocalDeviceHashGate As New Object()
    ''' <summary>
    ''' Computed once per process by GetLocalDeviceHash; set back to Nothing after clearing or
    ''' recovering state so the next use recomputes it.
    ''' </summary>
    Private Shared LocalDeviceHashCached As String = Nothing
    Private Shared ReadOnly EnsureStartupGate As New Object()
    ''' <summary>
    ''' Re-entrancy flag for the two Ensure...License entry points; a call arriving while one is
    ''' running returns True at once instead of running the checks twice.
    ''' </summary>
    Private Shared EnsureStartupInProgress As Boolean = False
    ''' <summary>
    ''' Monitor locks are re-entrant on the same thread, which lets ReadLocalLicenseState call
    ''' WriteLocalLicenseState while holding this lock.
    ''' </summary>
    Private Shared ReadOnly LicenseStateGate As New Object()

    ''' <summary>
    ''' Loads state in three tiers: the per-user JSON file; otherwise the program-folder file, which
    ''' is either set aside as foreign or copied into the per-user location; otherwise values
    ''' rebuilt from application settings. Parse or IO errors in the file tiers fall through to the
    ''' settings tier, so callers always get a non-null object.
    ''' </summary>
    Private Shared Function ReadLocalLicenseState() As LocalLicenseState
        SyncLock LicenseStateGate
            Try
                Dim path As String = LicenseStatePath()
                ' The program folder is consulted only when the per-user file is missing and no
                ' foreign folder file has already been set aside in this process.
                If Not IO.File.Exists(path) AndAlso Not LicenseService.ForeignFolderActivationRemoved Then
                    path = FolderLicenseStatePath()
                End If
                If IO.File.Exists(path) Then
                    Dim jsonRead As String = IO.File.ReadAllText(path, Encoding.UTF8)
                    Dim fromFile = JsonConvert.DeserializeObject(Of LocalLicenseState)(jsonRead)
                    If fromFile IsNot Nothing Then
                        ' Only a state that came from the program folder is device-checked; the
                        ' per-user file is trusted as already migrated.
                        If Not String.Equals(path, LicenseStatePath(), StringComparison.OrdinalIgnoreCase) Then
                            If Not IsFolderStateForThisDevice(fromFile) Then
                                SetAsideForeignFolderState(path)
                                fromFile = Nothing
                            Else
                                ' A matching folder state is written to the per-user path, so
                                ' later reads take the first branch and skip the device check.
                                WriteLocalLicenseState(fromFile)
                            End If
                        End If
                        If fromFile IsNot Nothing Then Return fromFile
                    End If
                End If
            Catch
            End Try

            ' Settings tier: copies each settings value, with Nothing turned into an empty string
            ' and trimmed; DeviceDiskSerial and the check timestamps have no settings counterpart
            ' and stay Nothing.
            Dim s As New LocalLicenseState() With {
                .LicenseClientId = If(My.Settings.LicenseClientId, "").Trim(),
                .LicenseExpiresAtUtc = If(My.Settings.LicenseExpiresAtUtc, "").Trim(),
                .LicenseLastCheckedInvoiceId = My.Settings.LicenseLastCheckedInvoiceId,
                .LicenseServerUrl = If(My.Settings.LicenseServerUrl, "").Trim(),
                .SupportPhone = If(My.Settings.SupportPhone, "").Trim(),
                .SupportWhatsApp = If(My.Settings.SupportWhatsApp, "").Trim(),
                .SupportMessage = If(My.Settings.SupportMessage, "").Trim()
            }
            Try
                ' The settings keep the token as base64 of DPAPI-protected bytes under the current
                ' user scope; malformed base64 or a failed unprotect leaves the token blank rather
                ' than throwing.
                Dim protectedB64 As String = (If(My.Settings.LicenseTokenProtected, "")).Trim()
                If Not String.IsNullOrWhiteSpace(protectedB64) Then
                    Dim cipher() As Byte = Convert.FromBase64String(protectedB64)
                    Dim plain() As Byte = ProtectedData.Unprotect(cipher, DpapiEntropy, DataProtectionScope.CurrentUser)
                    s.LicenseToken = Encoding.UTF8.GetString(plain)
                End If
            Catch
                s.LicenseToken = ""
            End Try
            ' Persists the rebuilt state when it has a client id or token, or a server URL; a
            ' completely empty settings set is returned without creating a file.
            If Not (String.IsNullOrWhiteSpace(s.LicenseClientId) AndAlso String.IsNullOrWhiteSpace(s.LicenseToken)) OrElse Not String.IsNullOrWhiteSpace(s.LicenseServerUrl) Then
                WriteLocalLicenseState(s)
            End If
            Return s
        End SyncLock
    End Function

    ''' <summary>
    ''' Serializes the whole state as indented JSON and swaps it in through a uniquely named temp
    ''' file, so a crash mid-write leaves the old file intact. File.Replace is used when a target
    ''' exists and File.Move when it does not; the Finally removes the temp file if either step
    ''' threw.
    ''' </summary>
    Private Shared Sub WriteLocalLicenseState(ByVal state As LocalLicenseState)
        SyncLock LicenseStateGate
            ' A Nothing state is stored as an all-empty object, which is how
            ' ClearStoredLicenseState resets the file.
            If state Is Nothing Then state = New LocalLicenseState()
            Dim json As String = JsonConvert.SerializeObject(state, Formatting.Indented)
            Dim path As String = LicenseStatePath()
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))

            Dim tempPath As String = path & "." & Guid.NewGuid().ToString("N") & ".tmp"
            Try
                IO.File.WriteAllText(tempPath, json, Encoding.UTF8)
                If IO.File.Exists(path) Then
                    IO.File.Replace(tempPath, path, Nothing)
                Else
                    IO.File.Move(tempPath, path)
                End If
            Finally
                If IO.File.Exists(tempPath) Then IO.File.Delete(tempPath)
            End Try

            ' Mirrors the fields into application settings as a secondary copy. The protected
            ' token setting is blanked, so after any write the token is read only from the JSON
            ' file. Settings failures are ignored because the file is already written.
            Try
                My.Settings.LicenseClientId = If(state.LicenseClientId, "")
                My.Settings.LicenseExpiresAtUtc = If(state.LicenseExpiresAtUtc, "")
                My.Settings.LicenseLastCheckedInvoiceId = state.LicenseLastCheckedInvoiceId
                My.Settings.LicenseServerUrl = If(state.LicenseServerUrl, "")
                My.Settings.SupportPhone = If(state.SupportPhone, "")
                My.Settings.SupportWhatsApp = If(state.SupportWhatsApp, "")
                My.Settings.SupportMessage = If(state.SupportMessage, "")
                My.Settings.LicenseTokenProtected = ""
                My.Settings.Save()
            Catch
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Every getter and setter below rereads the state, so each may trigger the migration path in
    ''' ReadLocalLicenseState; setters replace only their own field and rewrite the file.
    ''' </summary>
    Public Shared Function GetLicenseClientId() As String
        Return If(ReadLocalLicenseState().LicenseClientId, "").Trim()
    End Function
    Private Shared Sub SetLicenseClientId(ByVal value As String)
        Dim state As LocalLicenseState = ReadLocalLicenseState()
        state.LicenseClientId = If(value, "").Trim()
        WriteLocalLicenseState(state)
    End Sub
    Private Shared Function GetLicenseExpiresAtUtcValue() As String
        Return If(ReadLocalLicenseState().LicenseExpiresAtUtc, "").Trim()
    End Function

    ''' <summary>Last verified expiry (UTC, ISO) from the local license state — may be empty.</summary>
    Public Shared Function GetLicenseExpiresAtUtcForUi() As String
        Return GetLicenseExpiresAtUtcValue()
    End Function
    Private Shared Sub SetLicenseExpiresAtUtcValue(ByVal value As String)
        Dim state As LocalLicenseState = ReadLocalLicenseState()
        state.LicenseExpiresAtUtc = If(value, "").Trim()
        WriteLocalLicenseState(state)
    End Sub
    ''' <summary>
    ''' Returns the built-in address, not the configured LicenseServerUrl stored by the setter
    ''' below.
    ''' </summary>
    Public Shared Function GetLicenseServerUrlValue() As String
        Return GetDefaultServerUrl()
    End Function
    Public Shared Sub SetLicenseServerUrlValue(ByVal value As String)
        Dim state As LocalLicenseState = ReadLocalLicenseState()
        state.LicenseServerUrl = If(value, "").Trim()
        WriteLocalLicenseState(state)
    End Sub
    Private Shared Function GetLicenseLastCheckedInvoiceIdValue() As Integer
        Return ReadLocalLicenseState().LicenseLastCheckedInvoiceId
    End Function

    Private Shared Sub SetLicenseLastCheckedInvoiceIdValue(ByVal value As Integer)
        Dim state As LocalLicenseState = ReadLocalLicenseState()
        state.LicenseLastCheckedInvoiceId = value
        WriteLocalLicenseState(state)
    End Sub
    Private Shared Function GetLicenseLastServerCheckUtcValue() As String
        Return If(ReadLocalLicenseState().LicenseLastServerCheckUtc, "").Trim()
    End Function
    Private Shared Function GetLicenseLastMonthlyCheckPeriodValue() As String
        Return If(ReadLocalLicenseState().LicenseLastMonthlyCheckPeriod, "").Trim()
    End Function
    ''' <summary>
    ''' Formats the local time as year then month, e.g. a local time in March of a year ending in 25
    ''' gives "yyyy03" with that four-digit year.
    ''' </summary>
    Private Shared Function BuildMonthlyCheckPeriodKey(ByVal localNow As DateTime) As String
        Return localNow.ToString("yyyyMM", CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Called only after a server check succeeded; stores the UTC time in round-trip "o" form plus
    ''' the local month key.
    ''' </summary>
    Private Shared Sub MarkSuccessfulServerContact()
        Dim state As LocalLicenseState = ReadLocalLicenseState()
        state.LicenseLastServerCheckUtc = DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture)
        state.LicenseLastMonthlyCheckPeriod = BuildMonthlyCheckPeriodKey(DateTime.Now)
        WriteLocalLicenseState(state)
    End Sub
    Public Shared Function HasCurrentMonthlyCheck() As Boolean
        Return Not IsOnlineCheckDue()
    End Function
    ''' <summary>
    ''' Reads the issued-at and offline-valid-until instants from the saved token, but only after
    ''' the token passes full verification against this device; any failure returns False with both
    ''' values set to MinValue.
    ''' </summary>
    Private Shared Function TryGetVerifiedLeaseWindow(ByRef issuedAtUtc As DateTime, ByRef offlineValidUntilUtc As DateTime) As Boolean
        issuedAtUtc = DateTime.MinValue
        offlineValidUntilUtc = DateTime.MinValue
        Dim payload As LicenseTokenPayload = Nothing
        Dim expUtc As DateTime
        If Not TryParseAndVerifyToken(GetSavedLicenseToken(), payload, expUtc) Then Return False
        If payload Is Nothing Then Return False
        If Not ParseUtc(payload.IssuedAtUtc, issuedAtUtc) Then Return False
        If Not ParseUtc(payload.OfflineValidUntilUtc, offlineValidUntilUtc) Then Return False
        Return True
    End Function
    Private Shared Function TryGetLastSuccessfulCheckUtc(ByRef checkedAtUtc As DateTime) As Boolean
        checkedAtUtc = DateTime.MinValue
        Return ParseUtc(GetLicenseLastServerCheckUtcValue(), checkedAtUtc)
    End Function
    ''' <summary>
    ''' An online check is due when no verified token exists, when the clock is more than five
    ''' minutes before the issue time, when OnlineCheckIntervalDays have passed since issue, or when
    ''' the offline lease has ended. Example: issued at T with the lease ending at T+10 days, the
    ''' check is due from T+7 days; with the lease ending at T+3 days it is due from T+3 days.
    ''' </summary>
    Public Shared Function IsOnlineCheckDue() As Boolean
        Dim issuedAtUtc As DateTime
        Dim offlineValidUntilUtc As DateTime
        If TryGetVerifiedLeaseWindow(issuedAtUtc, offlineValidUntilUtc) Then
            If DateTime.UtcNow < issuedAtUtc.AddMinutes(-5) Then Return True
            Return DateTime.UtcNow >= issuedAtUtc.AddDays(OnlineCheckIntervalDays) OrElse DateTime.UtcNow >= offlineValidUntilUtc
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same verification and clock-skew rule as IsOnlineCheckDue, but only the offline lease end
    ''' counts, so it stays False during the span between the due check and the lease end. That span
    ''' is the grace in which failed server checks are tolerated.
    ''' </summary>
    Public Shared Function IsOfflineLeaseExpired() As Boolean
        Dim issuedAtUtc As DateTime
        Dim offlineValidUntilUtc As DateTime
        If TryGetVerifiedLeaseWindow(issuedAtUtc, offlineValidUntilUtc) Then
            If DateTime.UtcNow < issuedAtUtc.AddMinutes(-5) Then Return True
            Return DateTime.UtcNow >= offlineValidUntilUtc
        End If
        Return True
    End Function
    ''' <summary>
    ''' Shows the last successful server contact in local time using Egyptian Arabic formatting, or
    ''' an Arabic "not done" text when none is recorded; an unparsable stored value is returned as
    ''' stored.
    ''' </summary>
    Public Shared Function GetLastServerCheckDisplayText() As String
        Dim checkedAtIso As String = GetLicenseLastServerCheckUtcValue()
        If String.IsNullOrWhiteSpace(checkedAtIso) Then Return "لم يتم"

        Dim checkedAtUtc As DateTime
        If DateTime.TryParse(checkedAtIso, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, checkedAtUtc) Then
            Return checkedAtUtc.ToLocalTime().ToString("dd/MM/yyyy hh:mm tt", New CultureInfo("ar-EG"))
        End If

        Return checkedAtIso
    End Function
    Private Shared Sub SetSupportValues(ByVal phone As String, ByVal wa As String, ByVal msg As String)
        Dim state As LocalLicenseState = ReadLocalLicenseState()
        state.SupportPhone = If(phone, "").Trim()
        state.SupportWhatsApp = If(wa, "").Trim()
        state.SupportMessage = If(msg, "").Trim()
        WriteLocalLicenseState(state)
    End Sub
    Private Shared Function GetSupportPhoneValue() As String
        Return If(ReadLocalLicenseState().SupportPhone, "").Trim()
    End Function
    Private Shared Function GetSupportWhatsAppValue() As String
        Return If(ReadLocalLicenseState().SupportWhatsApp, "").Trim()
    End Function
    Private Shared Function GetSupportMessageValue() As String
        Return If(ReadLocalLicenseState().SupportMessage, "").Trim()
    End Function

    ''' <summary>
    ''' مسح كامل للبيانات المحفوظة للترخيص (ملف الحالة وقيم الإعدادات الحساسة).
    ''' بيانات الشركة وإعداد اسم المستخدم وكلمة المرور لا تتأثر.
    ''' </summary>
    Public Shared Sub ClearStoredLicenseState()
        Try
            My.Settings.LicenseClientId = ""
            My.Settings.LicenseExpiresAtUtc = ""
            My.Settings.LicenseTokenProtected = ""
            My.Settings.LicenseLastCheckedInvoiceId = 0
            My.Settings.SupportPhone = ""
            My.Settings.SupportWhatsApp = ""
            My.Settings.SupportMessage = ""
            My.Settings.Save()
            WriteLocalLicenseState(New LocalLicenseState())
            SyncLock LocalDeviceHashGate
                LocalDeviceHashCached = Nothing
                DiskSerialCandidatesCache = Nothing
            End SyncLock
            RecoveryAttempted = False
        Catch ex As Exception
            Throw New Exception("تعذر مسح بيانات التفعيل: " & ex.Message, ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' WMI may return Nothing or serials padded with spaces and NUL characters; trimming spaces,
    ''' then NULs, then spaces again turns " AB" followed by two NULs and a space into "AB".
    ''' </summary>
    Private Shared Function NormalizeWmiValue(ByVal v As Object) As String
        If v Is Nothing Then Return ""
        Dim s As String = Convert.ToString(v)
        If s Is Nothing Then Return ""
        Return s.Trim().Trim(ChrW(0)).Trim()
    End Function

#Region "Fingerprints"

    ''' <summary>
    ''' Returns the first non-blank ProcessorId from WMI, or "" if none is found or the query fails.
    ''' </summary>
    Public Shared Function GetCpuId() As String
        Try
            Using s As New ManagementObjectSearcher("SELECT ProcessorId FROM Win32_Processor")
                For Each obj As ManagementObject In s.Get()
                    Dim v As String = NormalizeWmiValue(obj("ProcessorId"))
                    If Not String.IsNullOrWhiteSpace(v) Then Return v
                Next
            End Using
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Same pattern as GetCpuId for the motherboard serial, which is one of the two inputs to
    ''' DeviceHash; "" when unavailable.
    ''' </summary>
    Public Shared Function GetBaseBoardSerial() As String
        Try
            Using s As New ManagementObjectSearcher("SELECT SerialNumber FROM Win32_BaseBoard")
                For Each obj As ManagementObject In s.Get()
                    Dim v As String = NormalizeWmiValue(obj("SerialNumber"))
                    If Not String.IsNullOrWhiteSpace(v) Then Return v
                Next
            End Using
        Catch
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Picks which of possibly several disk serials identifies this device, guided by the disk
    ''' serial and token saved in the state.
    ''' </summary>
    Public Shared Function GetDiskSerial() As String
        Dim candidates As String() = GetDiskSerialCandidates()
        Dim ls = ReadLocalLicenseState()
        Return SelectDeviceDiskSerial(candidates, ls.DeviceDiskSerial, ls.LicenseToken, GetBaseBoardSerial())
    End Function

    ''' <summary>
    ''' Chooses a disk serial in priority order: an exact case-insensitive match of the preferred
    ''' serial, then the candidate whose DeviceHash with the board serial equals the deviceHash in
    ''' the token's payload, then the alphabetically first candidate. The payload is only decoded
    ''' here, not signature-checked. Example: candidates "B2" and "a1" with no preferred match and
    ''' no token gives "a1".
    ''' </summary>
    Private Shared Function SelectDeviceDiskSerial(ByVal candidates As String(), ByVal preferred As String, ByVal token As String, ByVal board As String) As String
        If candidates Is Nothing OrElse candidates.Length = 0 Then Return ""
        Dim exact = candidates.FirstOrDefault(Function(s) String.Equals(s, preferred, StringComparison.OrdinalIgnoreCase))
        If exact IsNot Nothing Then Return exact
        Try
            Dim parts = If(token, "").Split("."c)
            If parts.Length = 2 Then
                Dim payload = JsonConvert.DeserializeObject(Of LicenseTokenPayload)(Encoding.UTF8.GetString(Base64UrlDecode(parts(0))))
                If payload IsNot Nothing Then
                    For Each c In candidates
                        If String.Equals(DeviceHash("", board, c), payload.DeviceHash, StringComparison.OrdinalIgnoreCase) Then Return c
                    Next
                End If
            End If
        Catch
        End Try
        ' Reached when no preferred or token match exists; ordering makes the choice stable across
        ' runs even though WMI enumeration order may vary.
        Return candidates.OrderBy(Function(s) s, StringComparer.OrdinalIgnoreCase).First()
    End Function

    ''' <summary>
    ''' Sorted, de-duplicated disk serials, filled on first use and cleared by
    ''' ClearStoredLicenseState.
    ''' </summary>
    Private Shared DiskSerialCandidatesCache As String()

    ''' <summary>
    ''' Collects serials from both Win32_PhysicalMedia and Win32_DiskDrive, since either query may
    ''' return nothing or fail; duplicates are dropped case-insensitively, the list is sorted and
    ''' capped at 16. Callers get a clone so they cannot alter the cache.
    ''' </summary>
    Public Shared Function GetDiskSerialCandidates() As String()
        SyncLock LocalDeviceHashGate
            If DiskSerialCandidatesCache IsNot Nothing Then Return CType(DiskSerialCandidatesCache.Clone(), String())
            Dim values As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Try
                Using s As New ManagementObjectSearcher("SELECT SerialNumber FROM Win32_PhysicalMedia")
                    For Each obj As ManagementObject In s.Get()
                        Dim v As String = NormalizeWmiValue(obj("SerialNumber"))
                        If Not String.IsNullOrWhiteSpace(v) Then values.Add(v)
                    Next
                End Using
            Catch
            End Try
            Try
                Using s As New ManagementObjectSearcher("SELECT SerialNumber FROM Win32_DiskDrive")
                    For Each obj As ManagementObject In s.Get()
                        Dim v As String = NormalizeWmiValue(obj("SerialNumber"))
                        If Not String.IsNullOrWhiteSpace(v) Then values.Add(v)
                    Next
                End Using
            Catch
            End Try
            DiskSerialCandidatesCache = values.OrderBy(Function(s) s, StringComparer.OrdinalIgnoreCase).Take(16).ToArray()
            Return CType(DiskSerialCandidatesCache.Clone(), String())
        End SyncLock
    End Function


#End Region

#Region "URL / TLS / Crypto"

    ''' <summary>
    ''' Removes a single trailing slash so paths like "/api/license/check" can be appended directly.
    ''' </summary>
    Private Shared Function ApiBaseUrl() As String
        Dim u = GetEffectiveServerUrl()
        If u.EndsWith("/") Then u = u.Substring(0, u.Length - 1)
        Return u
    End Function

    Private Shared Function GetDefaultServerUrl() As String
        Return "https://203.0.113.10"
    End Function

    Private Shared Function GetEffectiveServerUrl() As String
        ' The LicenseServerUrl setting, when set, is the address asked; every request still
        ' passes TryValidateBaseUrl against the built-in address.
        Dim configured As String = If(ReadLocalLicenseState().LicenseServerUrl, "").Trim()
        Return If(configured <> "", configured, GetDefaultServerUrl())
    End Function

    ''' <summary>
    ''' Restricts the process-wide ServicePointManager to TLS 1.2 before each request; failures to
    ''' set it are ignored and the request proceeds with the current setting.
    ''' </summary>
    Private Shared Sub EnsureTls12()
        Try
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Each call builds a new HttpClient around a LicenseHttpHandler constructed with the built-in
    ''' address; callers dispose it with Using.
    ''' </summary>
    Private Shared Function CreateLicenseHttpClient() As HttpClient
        Return New HttpClient(New LicenseHttpHandler(GetDefaultServerUrl()))
    End Function

    ''' <summary>
    ''' Accepts a URL only if it is absolute HTTPS with no user info, query or fragment, and equal
    ''' to the built-in address ignoring letter case and a trailing slash. On success baseUrl is
    ''' overwritten with the built-in form without a trailing slash, so requests always go to that
    ''' address. A blank input is first replaced with ApiBaseUrl; showUi adds Arabic warnings for
    ''' each rejection.
    ''' </summary>
    Private Shared Function TryValidateBaseUrl(ByRef baseUrl As String, ByVal showUi As Boolean) As Boolean
        If String.IsNullOrWhiteSpace(baseUrl) Then baseUrl = ApiBaseUrl()
        If String.IsNullOrWhiteSpace(baseUrl) Then Return False

        Dim u As Uri = Nothing
        If Not Uri.TryCreate(baseUrl, UriKind.Absolute, u) Then
            If showUi Then MessageBox.Show("رابط السيرفر غير صحيح: " & baseUrl, "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Read as: reject unless the scheme is HTTPS with no user info and no query, and also
        ' reject any fragment.
        If Not (String.Equals(u.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) AndAlso String.IsNullOrEmpty(u.UserInfo) AndAlso String.IsNullOrEmpty(u.Query)) OrElse Not String.IsNullOrEmpty(u.Fragment) Then
            If showUi Then MessageBox.Show("يلزم رابط HTTPS صالح بدون بيانات دخول أو معاملات إضافية لحماية التفعيل.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim pinned As Uri = Nothing
        If Not Uri.TryCreate(GetDefaultServerUrl(), UriKind.Absolute, pinned) OrElse Not String.Equals(u.AbsoluteUri.TrimEnd("/"c), pinned.AbsoluteUri.TrimEnd("/"c), StringComparison.OrdinalIgnoreCase) Then
            If showUi Then MessageBox.Show("رابط التفعيل لا يطابق السيرفر المعتمد في هذه النسخة.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        baseUrl = pinned.AbsoluteUri.TrimEnd("/"c)
        Return True
    End Function

    ''' <summary>
    ''' Builds the device identity from the motherboard and disk serials only: each is trimmed and
    ''' lower-cased, joined with "|", hashed with SHA-256 and written as 64 lower-case hex
    ''' characters. Example: board " ABC" and disk "X1" hash the string "abc|x1". The same inputs
    ''' must be used wherever a token's deviceHash is compared.
    ''' </summary>
    Private Shared Function DeviceHash(ByVal cpuId As String, ByVal baseBoardSerial As String, ByVal diskSerial As String) As String
        Dim rawIdentity As String = If(baseBoardSerial, "").Trim().ToLowerInvariant() & "|" & If(diskSerial, "").Trim().ToLowerInvariant()
        Using sha As SHA256 = SHA256.Create()
            Dim bytes As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(rawIdentity))
            Dim sb As New StringBuilder(bytes.Length * 2)
            For Each b In bytes
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Caches the hash for the process lifetime; after a state change that alters the chosen disk,
    ''' the cache must be cleared or verification keeps using the old disk.
    ''' </summary>
    Private Shared Function GetLocalDeviceHash() As String
        SyncLock LocalDeviceHashGate
            If LocalDeviceHashCached IsNot Nothing Then Return LocalDeviceHashCached
            LocalDeviceHashCached = DeviceHash(GetCpuId(), GetBaseBoardSerial(), GetDiskSerial())
            Return LocalDeviceHashCached
        End SyncLock
    End Function

    ''' <summary>
    ''' Restores standard base64 from base64url: maps "-" and "_" back to "+" and "/" and adds the
    ''' padding that was stripped. Example: "YWI" has length 3 mod 4, becomes "YWI=" and decodes to
    ''' the two bytes of "ab". A length of 1 mod 4 is left as is and FromBase64String throws, which
    ''' callers catch.
    ''' </summary>
    Private Shared Function Base64UrlDecode(ByVal input As String) As Byte()
        If input Is Nothing Then Return New Byte() {}
        Dim s As String = input.Replace("-", "+").Replace("_", "/")
        Select Case s.Length Mod 4
            Case 2 : s &= "=="
            Case 3 : s &= "="
        End Select
        Return Convert.FromBase64String(s)
    End Function

    ''' <summary>
    ''' Inverse of Base64UrlDecode: standard base64 with padding removed and "+" and "/" replaced;
    ''' Nothing or empty input gives "".
    ''' </summary>
    Private Shared Function Base64UrlEncode(ByVal bytes As Byte()) As String
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return ""
        Return Convert.ToBase64String(bytes).TrimEnd("="c).Replace("+", "-").Replace("/", "_")
    End Function

    ''' <summary>
    ''' RSA public key in .NET XML form used to verify token signatures; network methods also refuse
    ''' to run when this returns blank.
    ''' </summary>
    Private Shared Function GetPublicKeyXml() As String
        Return "<RSAKeyValue><Modulus>oRgMAQsLrdINvqubcJJdlYTg3jHlCUMEYPfYevHZHDeQAQgS9eP39EFhLp6XvK153R1Cg3eIxuTGrPhliZOWck+/KmtA4xtKaV7MRGlPiHqoc7G7KzLY+DDX8P8e/3bN5eEjLcTWvk+Cu9DFsvZ4n8GYyJuEHpiI/PPDUpvMk3mw7tZQk1FJMABUDJFDfjBO9+pySrhAP/ge8H8vSsiB2RtJ9sJbdaDMcjK5g7K6B5rUNaABECI+WEPo6gq5Oyr+ceGCim+NOK3QQzu/rgnCF1n46EiCppqnHcf7NmJvGaI0CwgQ3wsYpxaqfHtFunm5lubikR0vGoaNQO6nXvh42/PqxnlGnn+VtOZGHgsj9OD44e3oFkUD8xH8Xb4nSdw3dsXaynNor/N/BAm8RUHE+xIapquVVBy9Y4+j+4ORT8tpRaaO8rFAmhdP54nSKNVHUD6I2+MmBsIe8jqlXlAXIMFWRkbJQlb9J1pfnbbPLFmwrzwNufE0tzsop0BLg2N9</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
    End Function

    ''' <summary>
    ''' Builds a provider from the XML key; PersistKeyInCsp False keeps the import from storing a
    ''' key container. The caller owns and disposes the provider.
    ''' </summary>
    Private Shared Function TryGetRsaPublicProvider(ByRef rsa As RSACryptoServiceProvider) As Boolean
        rsa = Nothing
        Dim xml As String = GetPublicKeyXml()
        If String.IsNullOrWhiteSpace(xml) Then Return False
        Try
            Dim provider As New RSACryptoServiceProvider()
            provider.PersistKeyInCsp = False
            provider.FromXmlString(xml)
            rsa = provider
            Return True
        Catch
            Return False
        End Try
    End Function

#End Region

#Region "Local state helpers (UTC ISO8601)"

    ''' <summary>
    ''' Read failures are turned into "" so callers treat them as "no token".
    ''' </summary>
    Private Shared Function GetSavedLicenseToken() As String
        Try
            Return If(ReadLocalLicenseState().LicenseToken, "").Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Replaces only the token field; other state is kept. Errors are ignored, so a failed save
    ''' leaves the previous token in place.
    ''' </summary>
    Private Shared Sub SaveLicenseTokenProtected(ByVal token As String)
        Try
            Dim state As LocalLicenseState = ReadLocalLicenseState()
            state.LicenseToken = If(token, "")
            WriteLocalLicenseState(state)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Token format is two base64url segments, payload and signature; a three-part token is
    ''' rejected. The signature must verify as RSA with SHA-256 over the exact payload bytes before
    ''' the JSON is even parsed. The payload must then have a client id, this program name, version
    ''' 3, parsable expiry, issue and offline-lease instants, a lease ending no later than expiry,
    ''' an issue time no more than five minutes in the future, and a deviceHash equal to
    ''' expectedDeviceHash or, when that is Nothing, the local device hash.
    ''' </summary>
    Private Shared Function TryParseAndVerifyToken(ByVal token As String, ByRef payload As LicenseTokenPayload, ByRef expUtc As DateTime, Optional ByVal expectedDeviceHash As String = Nothing) As Boolean
        payload = Nothing
        expUtc = DateTime.MinValue

        If String.IsNullOrWhiteSpace(token) Then Return False
        Dim parts = token.Split("."c)
        If parts.Length <> 2 Then Return False

        Dim payloadBytes() As Byte
        Dim sig() As Byte
        Try
            payloadBytes = Base64UrlDecode(parts(0))
            sig = Base64UrlDecode(parts(1))
        Catch
            Return False
        End Try

        ' An empty payload or signature would otherwise reach VerifyData; rejecting it early keeps
        ' "." and similar inputs out.
        If payloadBytes.Length = 0 OrElse sig.Length = 0 Then Return False

        Dim rsaPublic As System.Security.Cryptography.RSACryptoServiceProvider = Nothing
        If Not TryGetRsaPublicProvider(rsaPublic) Then Return False

        Using rsaPublic
            Dim verified As Boolean = False
            Try
                verified = rsaPublic.VerifyData(payloadBytes, New System.Security.Cryptography.SHA256CryptoServiceProvider(), sig)
            Catch
                verified = False
            End Try
            If Not verified Then Return False
        End Using

        Dim p As LicenseTokenPayload = Nothing
        Try
            p = JsonConvert.DeserializeObject(Of LicenseTokenPayload)(Encoding.UTF8.GetString(payloadBytes))
        Catch
            Return False
        End Try

        If p Is Nothing OrElse String.IsNullOrWhiteSpace(p.ClientId) Then Return False
        If Not String.Equals(p.ProgramName, LicenseProgramName, StringComparison.OrdinalIgnoreCase) Then Return False
        If p.Ver <> 3 Then Return False
        Dim exp As DateTime
        If Not ParseUtc(p.ExpUtc, exp) Then Return False
        Dim issuedAtUtc As DateTime
        Dim offlineValidUntilUtc As DateTime
        If Not ParseUtc(p.IssuedAtUtc, issuedAtUtc) OrElse Not ParseUtc(p.OfflineValidUntilUtc, offlineValidUntilUtc) Then Return False
        ' Example: a token issued at T is accepted from T minus 5 minutes on; a token whose lease
        ' ends after its expiry is refused outright.
        If offlineValidUntilUtc > exp OrElse DateTime.UtcNow < issuedAtUtc.AddMinutes(-5) Then Return False

        ' Callers checking a token for a device state other than the current one pass their own
        ' hash here, such as recovery and the folder-state check.
        Dim localHash As String = If(expectedDeviceHash, GetLocalDeviceHash())
        If Not String.Equals(If(p.DeviceHash, "").Trim(), localHash, StringComparison.OrdinalIgnoreCase) Then Return False

        payload = p
        expUtc = exp
        Return True
    End Function

    ''' <summary>
    ''' Adds one rule to full token verification: the token's client id must equal the stored client
    ''' id, so a valid token for another customer left in the file counts as no license.
    ''' </summary>
    Private Shared Function TryGetVerifiedLicenseStatus(ByRef expUtc As DateTime, ByRef blocked As Boolean) As Boolean
        expUtc = DateTime.MinValue
        blocked = False

        Dim token As String = GetSavedLicenseToken()
        If String.IsNullOrWhiteSpace(token) Then Return False

        Dim payload As LicenseTokenPayload = Nothing
        Dim verifiedExpUtc As DateTime
        If Not TryParseAndVerifyToken(token, payload, verifiedExpUtc) Then Return False
        If Not String.Equals(payload.ClientId, GetLicenseClientId(), StringComparison.OrdinalIgnoreCase) Then Return False

        blocked = payload.Blocked
        expUtc = verifiedExpUtc
        Return True
    End Function

    ''' <summary>
    ''' AssumeUniversal treats a string without an offset as UTC and AdjustToUniversal converts one
    ''' with an offset to UTC, so every stored time compares directly with DateTime.UtcNow.
    ''' </summary>
    Private Shared Function ParseUtc(ByVal iso As String, ByRef dt As DateTime) As Boolean
        dt = DateTime.MinValue
        If String.IsNullOrWhiteSpace(iso) Then Return False
        Return DateTime.TryParse(iso, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, dt)
    End Function

    ''' <summary>
    ''' Expired means no verified token, a token marked blocked, or the current UTC time at or past
    ''' the token's expiry; it never consults the LicenseExpiresAtUtc field, which is for display
    ''' only.
    ''' </summary>
    Public Shared Function IsExpired() As Boolean
        Dim exp As DateTime
        Dim blocked As Boolean
        If TryGetVerifiedLicenseStatus(exp, blocked) Then
            If blocked Then Return True
            Return DateTime.UtcNow >= exp
        End If
        Return True
    End Function

    ''' <summary>
    ''' Appends phone and WhatsApp lines only for values that are present, each on its own line
    ''' after the main message.
    ''' </summary>
    Private Shared Function BuildBlockedSupportDetails() As String
        Dim phone = GetSupportPhoneValue()
        Dim wa = GetSupportWhatsAppValue()
        Dim extra = ""
        If Not String.IsNullOrWhiteSpace(phone) Then extra &= vbCrLf & "هاتف: " & phone
        If Not String.IsNullOrWhiteSpace(wa) Then extra &= vbCrLf & "واتساب: " & wa
        Return extra
    End Function

    ''' <summary>
    ''' Uses the server-supplied support message when present, otherwise a fixed Arabic text saying
    ''' the license period has ended.
    ''' </summary>
    Private Shared Function GetBlockedMessageText() As String
        Dim msg = GetSupportMessageValue()
        If String.IsNullOrWhiteSpace(msg) Then
            msg = "انتهت مدة الترخيص. يجب الرجوع للشركة لتجديد الاشتراك."
        End If
        Return msg & BuildBlockedSupportDetails()
    End Function
    Public Shared Sub ShowBlockedMessage()
        MessageBox.Show(GetBlockedMessageText(), "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Application.Exit closes forms after the current handler returns, so callers still return
    ''' False themselves to stop further work.
    ''' </summary>
    Public Shared Sub ShowBlockedAndExit()
        ShowBlockedMessage()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Answers whether the saved token is genuine but issued for different hardware. The token is
    ''' decoded to get its deviceHash, verified against that same hash so only signed tokens count,
    ''' and then compared with the local hash. Unsigned, unparsable or absent tokens give False
    ''' rather than triggering the other-device prompt.
    ''' </summary>
    Public Shared Function IsSavedActivationForOtherDevice() As Boolean
        Try
            Dim saved As String = GetSavedLicenseToken()
            If String.IsNullOrWhiteSpace(saved) Then Return False
            Dim parts = saved.Split("."c)
            If parts.Length <> 2 Then Return False
            Dim payload = JsonConvert.DeserializeObject(Of LicenseTokenPayload)(Encoding.UTF8.GetString(Base64UrlDecode(parts(0))))
            If payload Is Nothing OrElse String.IsNullOrWhiteSpace(payload.DeviceHash) Then Return False
            ' هل التوكن المحفوظ ده صحيح (متوقع وسيرفر)؟ لو مش صحيح يبقى مهو بتاع تفعيل قديم.
            Dim expU As DateTime
            If Not TryParseAndVerifyToken(saved, Nothing, expU, payload.DeviceHash.Trim()) Then Return False
            Return Not String.Equals(payload.DeviceHash.Trim(), GetLocalDeviceHash(), StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Makes ResolveActivationFromOtherDevice act once per process; later calls return True without
    ''' prompting.
    ''' </summary>
    Private Shared _deviceCheckDone As Boolean
    ''' <summary>
    ''' Reading the state first may set aside a foreign program-folder file and raise
    ''' ForeignFolderActivationRemoved, which the ElseIf relies on. A genuine token for other
    ''' hardware prompts in Arabic: Yes clears all license state so this PC can be activated, No
    ''' exits the application and returns False.
    ''' </summary>
    Private Shared Function ResolveActivationFromOtherDevice(ByVal owner As IWin32Window) As Boolean
        If _deviceCheckDone Then Return True
        _deviceCheckDone = True
        Dim state = ReadLocalLicenseState()
        If IsSavedActivationForOtherDevice() Then
            Dim choice = MessageBox.Show(owner, "التفعيل المسجل على الجهاز ده بتاع جهاز تاني" & vbCrLf & "(سيريال الهارد أو اللوحة الأم مختلف — غالبًا البرنامج اتنقل أو الهارد اتغير)." & vbCrLf & vbCrLf & "نعم: امسح التفعيل القديم وفعّل الجهاز ده" & vbCrLf & "لا: خروج", "التفعيل", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)
            If choice <> DialogResult.Yes Then
                Application.Exit()
                Return False
            End If
            ClearStoredLicenseState()
        ElseIf LicenseService.ForeignFolderActivationRemoved AndAlso String.IsNullOrWhiteSpace(state.LicenseClientId) Then
            MessageBox.Show(owner, "البرنامج ده اتنقل من جهاز تاني متفعّل، فالتفعيل القديم اتشال." & vbCrLf & "فعّل الجهاز ده من الشاشة الجاية.", "التفعيل", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Startup gate. Order matters: a force_activation.txt in the program folder clears state,
    ''' foreign-device state is resolved, a silent recovery is tried when there is no client id or
    ''' the license is expired, then a server refresh that may exit if blocked, then the activation
    ''' form if still needed. After that a client id and unexpired token are required and the
    ''' periodic server check must pass; every failure exits the application.
    ''' </summary>
    Public Shared Function EnsureStartupLicense(ByVal owner As IWin32Window) As Boolean
        SyncLock EnsureStartupGate
            If EnsureStartupInProgress Then Return True
            EnsureStartupInProgress = True
        End SyncLock
        Try
            Try
                ' The marker file is not deleted, so state is cleared again on every start while
                ' it exists.
                Dim forcePath As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "force_activation.txt")
                If IO.File.Exists(forcePath) Then
                    ClearStoredLicenseState()
                End If
            Catch
            End Try

            If Not ResolveActivationFromOtherDevice(owner) Then Return False

            If String.IsNullOrWhiteSpace(GetLicenseClientId()) OrElse IsExpired() Then
                TryRecoverFromServer(False)
            End If

            Dim clientIdStartup As String = GetLicenseClientId()
            Dim needActivation As Boolean = String.IsNullOrWhiteSpace(clientIdStartup) OrElse LicenseService.IsExpired()
            ' A stored client id with an expired or unverifiable token gets one online refresh
            ' before falling back to the activation form.
            If needActivation AndAlso Not String.IsNullOrWhiteSpace(clientIdStartup) Then
                Try
                    If LicenseService.RefreshFromServer(0, True) AndAlso Not LicenseService.IsExpired() Then
                        needActivation = False
                    End If
                Catch
                End Try
            End If

            If needActivation Then
                Using frm As New frmActivation()
                    Dim dr As DialogResult = frm.ShowDialog(owner)
                    If dr <> DialogResult.OK Then
                        Application.Exit()
                        Return False
                    End If
                End Using
            End If

            ' Reread because the activation form or recovery may have stored a new client id.
            clientIdStartup = GetLicenseClientId()
            If String.IsNullOrWhiteSpace(clientIdStartup) Then
                Application.Exit()
                Return False
            End If

            If LicenseService.IsExpired() Then
                LicenseService.ShowBlockedAndExit()
                Return False
            End If
            If Not EnsureMonthlyServerCheck(owner) Then
                Application.Exit()
                Return False
            End If

            Return True
        Finally
            ' Cleared in Finally so an exception or early return does not leave later calls
            ' short-circuiting to True.
            SyncLock EnsureStartupGate
                EnsureStartupInProgress = False
            End SyncLock
        End Try

    End Function

    ''' <summary>
    ''' Same sequence as EnsureStartupLicense, but the server refresh passes
    ''' exitApplicationIfBlocked False so a blocked result flows into the expiry check and
    ''' ShowBlockedAndExit, and expiry is checked again after the periodic check, since that check
    ''' may have stored a newly blocked or expired token.
    ''' </summary>
    Public Shared Function EnsureLoginLicenseSilent(ByVal owner As IWin32Window) As Boolean
        SyncLock EnsureStartupGate
            If EnsureStartupInProgress Then Return True
            EnsureStartupInProgress = True
        End SyncLock
        Try
            Try
                Dim forcePath As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "force_activation.txt")
                If IO.File.Exists(forcePath) Then
                    ClearStoredLicenseState()
                End If
            Catch
            End Try

            If Not ResolveActivationFromOtherDevice(owner) Then Return False

            If String.IsNullOrWhiteSpace(GetLicenseClientId()) OrElse IsExpired() Then
                TryRecoverFromServer()
            End If

            Dim clientIdSilent As String = GetLicenseClientId()
            Dim needActivation As Boolean = String.IsNullOrWhiteSpace(clientIdSilent) OrElse LicenseService.IsExpired()
            If needActivation AndAlso Not String.IsNullOrWhiteSpace(clientIdSilent) Then
                Try
                    If LicenseService.RefreshFromServer(0, False) AndAlso Not LicenseService.IsExpired() Then
                        needActivation = False
                    End If
                Catch
                End Try
            End If

            If needActivation Then
                Using frm As New frmActivation()
                    Dim dr As DialogResult = frm.ShowDialog(owner)
                    If dr <> DialogResult.OK Then
                        Application.Exit()
                        Return False
                    End If
                End Using
            End If

            clientIdSilent = GetLicenseClientId()
            If String.IsNullOrWhiteSpace(clientIdSilent) Then
                Application.Exit()
                Return False
            End If

            If LicenseService.IsExpired() Then
                LicenseService.ShowBlockedAndExit()
                Return False
            End If
            If Not EnsureMonthlyServerCheck(owner) Then
                Application.Exit()
                Return False
            End If
            If LicenseService.IsExpired() Then
                LicenseService.ShowBlockedAndExit()
                Return False
            End If

            Return True
        Finally
            SyncLock EnsureStartupGate
                EnsureStartupInProgress = False
            End SyncLock
        End Try
    End Function

    ''' <summary>
    ''' Refreshes only when a client id exists and a check is due; the result and any exception are
    ''' ignored, so the saved state alone records whether it worked.
    ''' </summary>
    Private Shared Sub RunSilentMonthlyServerCheck()
        Dim clientId = GetLicenseClientId()
        If String.IsNullOrWhiteSpace(clientId) Then Return
        If Not IsOnlineCheckDue() Then Return
        Try
            RefreshFromServer(0, False)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when no check is due, when the refresh succeeds, or, on a failed refresh, while
    ''' the offline lease still runs. Once the lease has ended the activation form is shown in a
    ''' mode that requires a successful check, and its OK only counts if afterwards no check is due
    ''' and the license is unexpired.
    ''' </summary>
    Private Shared Function EnsureMonthlyServerCheck(ByVal owner As IWin32Window) As Boolean
        Dim clientId As String = GetLicenseClientId()
        If String.IsNullOrWhiteSpace(clientId) Then Return False
        If Not IsOnlineCheckDue() Then Return True
        If RefreshFromServer(0, False) Then Return True
        If Not IsOfflineLeaseExpired() Then Return True

        MessageBox.Show("انتهت فترة السماح للعمل بدون إنترنت. يلزم الاتصال بالسيرفر لتجديد تصريح التشغيل.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Using frm As New frmActivation()
            frm.RequireSuccessfulMonthlyCheck = True
            If frm.ShowDialog(owner) = DialogResult.OK Then
                If Not IsOnlineCheckDue() AndAlso Not IsExpired() Then Return True
            End If
        End Using
        Return False
    End Function
#End Region

#Region "Rental / Online Check"
    ''' <summary>
    ''' Gate before saving an invoice: with a check due, the invoice id is sent with the refresh; a
    ''' failed refresh is tolerated while the offline lease lasts. The last checked invoice id is
    ''' stored only when the sale is allowed, clamped so a negative id such as -5 is stored as 0.
    ''' </summary>
    Public Shared Function EnsureCanSellInvoice(ByVal invoiceId As Integer) As Boolean
        Dim clientId As String = GetLicenseClientId()
        If String.IsNullOrWhiteSpace(clientId) Then
            MessageBox.Show("لا يوجد تفعيل صالح لهذا الجهاز. الرجاء فتح شاشة التفعيل أولاً.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If IsOnlineCheckDue() AndAlso Not RefreshFromServer(invoiceId, False) Then
            If IsOfflineLeaseExpired() Then
                MessageBox.Show("انتهت فترة السماح للعمل بدون إنترنت. اتصل بالسيرفر ثم أعد المحاولة.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        If IsExpired() Then
            ShowBlockedMessage()
            Return False
        End If

        SetLicenseLastCheckedInvoiceIdValue(Math.Max(0, invoiceId))
        Return True
    End Function

    ''' <summary>
    ''' Limits automatic recovery to one attempt per process unless forced; ClearStoredLicenseState
    ''' resets it.
    ''' </summary>
    Private Shared RecoveryAttempted As Boolean

    ''' <summary>
    ''' نسخة احتياطية: لو مسحصلش التفعيل من خلال السيرفر اثناء التسجيل نبعت تلقائي سيريال الهارد
    ''' ديسك السي بيتم مطابقته على السيرفر وياخد الترخيص الي اتمنحله لنفس الهارد ديسك
    ''' </summary>
    Public Shared Function TryRecoverFromServer(Optional ByVal force As Boolean = False) As Boolean
        ' The flag is set before any network work, so a failure or exception still counts as the
        ' attempt.
        If RecoveryAttempted AndAlso Not force Then Return False
        RecoveryAttempted = True
        Try
            Dim base As String = Nothing
            If String.IsNullOrWhiteSpace(GetPublicKeyXml()) OrElse
               Not TryValidateBaseUrl(base, False) Then Return False

            ' Only serials passing IsRecoverableSerial are sent, so placeholder serials shared by
            ' many machines cannot match another customer's license; a missing board serial or no
            ' usable disk aborts.
            Dim candidates() As String = GetDiskSerialCandidates().Where(Function(s) IsRecoverableSerial(s)).ToArray()
            Dim board As String = GetBaseBoardSerial()
            If String.IsNullOrWhiteSpace(board) OrElse candidates.Length = 0 Then Return False

            EnsureTls12()
            Dim req = New With {.AppName = LicenseProgramName, .CpuId = GetCpuId(), .BaseBoardSerial = board, .DiskSerials = candidates}

            Using http = LicenseService.CreateLicenseHttpClient()
                http.Timeout = TimeSpan.FromSeconds(8)
                Using content = New StringContent(JsonConvert.SerializeObject(req), Encoding.UTF8, "application/json")
                    ' The POST blocks the calling thread until the 8-second timeout; any
                    ' non-success status, bad JSON or exception returns False without touching
                    ' stored state.
                    Dim resp = http.PostAsync(base & "/api/license/recover", content).GetAwaiter().GetResult()
                    Using resp
                        If Not resp.IsSuccessStatusCode Then Return False
                        Dim json = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult()
                        Dim recovery = JsonConvert.DeserializeObject(Of LicenseRecoveryResponse)(json)
                        Dim recoveredState As LocalLicenseState = Nothing
                        If Not TryCreateRecoveredState(recovery, candidates, board, recoveredState) Then Return False
                        ' The recovered state replaces the whole file, and the hash cache is
                        ' dropped so the next GetLocalDeviceHash uses the recovered
                        ' DeviceDiskSerial through GetDiskSerial.
                        WriteLocalLicenseState(recoveredState)
                        SyncLock LocalDeviceHashGate
                            LocalDeviceHashCached = Nothing
                        End SyncLock
                        ' Recovery reports success only if the stored token is unexpired and its
                        ' offline lease still runs.
                        Return Not IsExpired() AndAlso Not IsOfflineLeaseExpired()
                    End Using
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Accepts a recovery reply only if its disk serial is one of the candidates that were sent,
    ''' and its token verifies against the hash of the board serial and that disk, is not blocked,
    ''' belongs to the returned client id, and has both expiry and offline lease in the future. The
    ''' new state keeps the server URL at the built-in address, records now as the last check, and
    ''' leaves the invoice id at 0.
    ''' </summary>
    Private Shared Function TryCreateRecoveredState(ByVal response As LicenseRecoveryResponse, ByVal candidates() As String, ByVal board As String, ByRef state As LocalLicenseState) As Boolean
        state = Nothing
        If response Is Nothing OrElse String.IsNullOrWhiteSpace(response.ClientId) OrElse candidates Is Nothing Then Return False
        Dim deviceDisk As String = candidates.FirstOrDefault(Function(s) String.Equals(s, response.DiskSerial, StringComparison.OrdinalIgnoreCase))
        If deviceDisk Is Nothing Then Return False
        Dim payload As LicenseTokenPayload = Nothing
        Dim expUtc As DateTime
        If Not TryParseAndVerifyToken(response.LicenseToken, payload, expUtc, DeviceHash("", board, deviceDisk)) Then Return False
        If payload.Blocked OrElse expUtc <= DateTime.UtcNow OrElse Not String.Equals(payload.ClientId, response.ClientId, StringComparison.OrdinalIgnoreCase) Then Return False
        Dim offlineValidUntilUtc As DateTime
        If Not ParseUtc(payload.OfflineValidUntilUtc, offlineValidUntilUtc) OrElse offlineValidUntilUtc <= DateTime.UtcNow Then Return False
        state = New LocalLicenseState() With {
            .LicenseClientId = payload.ClientId,
            .LicenseExpiresAtUtc = expUtc.ToString("O", CultureInfo.InvariantCulture),
            .LicenseToken = response.LicenseToken,
            .DeviceDiskSerial = deviceDisk,
            .LicenseServerUrl = GetDefaultServerUrl(),
            .LicenseLastServerCheckUtc = DateTime.UtcNow.ToString("O", CultureInfo.InvariantCulture),
            .SupportPhone = response.SupportPhone,
            .SupportWhatsApp = response.SupportWhatsApp,
            .SupportMessage = response.Message
        }
        Return True
    End Function

    ''' <summary>
    ''' فلتر للتحقق ان السيريال اللي متجيب من الهارد قابل للاسترداد
    ''' </summary>
    Private Shared Function IsRecoverableSerial(ByVal value As String) As Boolean
        Dim normalized As String = If(value, "").Trim()
        If normalized.Length < 3 OrElse normalized.Length > 256 OrElse normalized.All(
            Function(c As Char) c = "0"c OrElse c = "F"c OrElse c = "f"c OrElse Char.IsWhiteSpace(c)) Then Return False

        Dim forbiddenSerials = New String() {
            "unknown", "none", "default string", "to be filled by o.e.m.", "not specified", "not applicable", "system serial number"}

        Return Not forbiddenSerials.Contains(normalized, StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Sends client id, invoice id, device fingerprints and app version to the check endpoint. The
    ''' reply must carry a token that passes full verification for this device and matches the
    ''' stored client id; expiry, support fields and token are saved before the blocked test, so a
    ''' blocked token is stored and makes IsExpired True afterwards. Success requires not blocked,
    ''' unexpired and a running offline lease.
    ''' </summary>
    Private Shared Function CheckWithServer(ByVal invoiceId As Integer, Optional ByVal exitApplicationIfBlocked As Boolean = True) As Boolean
        Try
            EnsureTls12()

            Dim base As String = Nothing
            If Not TryValidateBaseUrl(base, False) Then Return False

            Dim clientId = GetLicenseClientId()
            If String.IsNullOrWhiteSpace(clientId) Then Return False

            Dim cpu = GetCpuId()
            Dim board = GetBaseBoardSerial()
            Dim disk = GetDiskSerial()

            Dim url As String = base & "/api/license/check"

            Using http = CreateLicenseHttpClient()
                ' Six-second timeout for both the POST and the GET fallback.
                http.Timeout = TimeSpan.FromSeconds(6)

                Dim json As String = Nothing
                Try
                    Dim req As New LicenseCheckRequest() With {
                        .ClientId = clientId,
                        .InvoiceId = invoiceId,
                        .CpuId = cpu,
                        .BaseBoardSerial = board,
                        .DiskSerial = disk,
                        .DeviceName = Environment.MachineName,
                        .AppName = LicenseProgramName,
                        .AppVersion = Windows.Forms.Application.ProductVersion
                    }
                    Dim body As String = JsonConvert.SerializeObject(req)

                    Dim resp = http.PostAsync(url, New StringContent(body, Encoding.UTF8, "application/json")).GetAwaiter().GetResult()
                    Dim respText As String = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult()

                    If resp.IsSuccessStatusCode Then
                        json = respText
                    Else
                        ' A 404 or 405 switches to the GET form of the same endpoint; any other
                        ' non-success status ends the check with False.
                        If resp.StatusCode = Net.HttpStatusCode.NotFound OrElse resp.StatusCode = Net.HttpStatusCode.MethodNotAllowed Then
                            json = Nothing
                        Else
                            Return False
                        End If
                    End If
                Catch
                    ' A transport failure or timeout on the POST also falls back to GET; if the
                    ' GET fails too, its exception reaches the outer Catch and the result is
                    ' False.
                    json = Nothing
                End Try

                ' The query form carries only client id, invoice id and app name, not the device
                ' fingerprints; the returned token is still checked against the local device hash.
                If String.IsNullOrWhiteSpace(json) Then
                    Dim getUrl As String = base & "/api/license/check?clientId=" & Uri.EscapeDataString(clientId) _
                                           & "&invoiceId=" & invoiceId.ToString() _
                                           & "&appName=" & Uri.EscapeDataString(LicenseProgramName)
                    json = http.GetStringAsync(getUrl).GetAwaiter().GetResult()
                End If
                If String.IsNullOrWhiteSpace(json) Then Return False

                Dim r = JsonConvert.DeserializeObject(Of LicenseCheckResponse)(json)
                If r Is Nothing Then Return False

                If String.IsNullOrWhiteSpace(GetPublicKeyXml()) Then Return False
                If String.IsNullOrWhiteSpace(r.LicenseToken) Then Return False

                Dim p As LicenseTokenPayload = Nothing
                Dim expUtc As DateTime
                If Not TryParseAndVerifyToken(r.LicenseToken, p, expUtc) Then Return False
                If Not String.Equals(p.ClientId, clientId, StringComparison.OrdinalIgnoreCase) Then Return False

                Dim exp As String = expUtc.ToString("O", CultureInfo.InvariantCulture)
                SetLicenseExpiresAtUtcValue(exp)

                SetSupportValues(r.SupportPhone, r.SupportWhatsApp, r.Message)
                If Not String.IsNullOrWhiteSpace(r.LicenseToken) Then SaveLicenseTokenProtected(r.LicenseToken)

                ' Either the token's own blocked flag or the response's IsBlocked field stops the
                ' check; the application exits only when the caller asked for it.
                If p.Blocked OrElse r.IsBlocked Then
                    If exitApplicationIfBlocked Then
                        ShowBlockedAndExit()
                    End If
                    Return False
                End If

                Return Not IsExpired() AndAlso Not IsOfflineLeaseExpired()
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The last-contact time and month key are updated only on success, which is what the
    ''' offline-lease messages and the display text rely on.
    ''' </summary>
    Public Shared Function RefreshFromServer(Optional ByVal invoiceId As Integer = 0, Optional ByVal exitApplicationIfBlocked As Boolean = True) As Boolean
        Dim ok As Boolean = CheckWithServer(invoiceId, exitApplicationIfBlocked)
        If ok Then MarkSuccessfulServerContact()
        Return ok
    End Function

#End Region

#Region "Support registration"
    ''' <summary>
    ''' Best-effort upload of company details tied to the stored client id; returns the HTTP success
    ''' flag and turns any exception, invalid URL or missing client id into False.
    ''' </summary>
    Public Shared Function SyncCompanyProfile(ByVal companyName As String, ByVal address As String, ByVal contactNo As String, ByVal emailId As String, ByVal tin As String, ByVal stNo As String, ByVal cin As String) As Boolean
        Try
            EnsureTls12()
            Dim base As String = Nothing
            If Not TryValidateBaseUrl(base, False) Then Return False
            Dim clientId = GetLicenseClientId()
            If String.IsNullOrWhiteSpace(clientId) Then Return False
            Dim request As New ClientProfileSyncRequest() With {
                .ClientId = clientId,
                .CompanyName = companyName,
                .Address = address,
                .ContactNo = contactNo,
                .EmailId = emailId,
                .Tin = tin,
                .StNo = stNo,
                .Cin = cin
            }
            Dim json As String = JsonConvert.SerializeObject(request)
            Using http = CreateLicenseHttpClient()
                http.Timeout = TimeSpan.FromSeconds(8)
                Dim content As New StringContent(json, Encoding.UTF8, "application/json")
                Dim url As String = base & "/api/license/client-profile"
                Dim resp = http.PostAsync(url, content).GetAwaiter().GetResult()
                Return resp.IsSuccessStatusCode
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Registers this PC with the server and stores the resulting activation. Failures show Arabic
    ''' messages, except a token that is blocked, expired or has an ended offline lease, which
    ''' returns False silently. On success the contact fields go to settings, client id, expiry,
    ''' support fields and token go to the state file, the contact time is marked, and the company
    ''' profile is synced when any field is present.
    ''' </summary>
    Public Shared Function RegisterClient(ByVal orgName As String,
                                          ByVal responsible As String,
                                          ByVal mobile As String,
                                          ByVal address As String,
                                          Optional ByVal activationUserName As String = "",
                                          Optional ByVal activationPassword As String = "") As Boolean
        Try
            EnsureTls12()

            ' Unlike the other network methods this passes the current effective URL into
            ' validation, with messages shown, so a configured address that does not match the
            ' built-in one is reported to the user.
            Dim base As String = ApiBaseUrl()
            If String.IsNullOrWhiteSpace(base) Then
                MessageBox.Show("من فضلك ضع رابط السيرفر (LicenseServerUrl).", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            If Not TryValidateBaseUrl(base, True) Then Return False
            If String.IsNullOrWhiteSpace(GetPublicKeyXml()) Then
                MessageBox.Show("ظ‡ط°ظ‡ ط§ظ„ظ†ط³ط®ط© ط؛ظٹط± ظ…ط¬ظ‡ط²ط© ط¨ظ…ظپطھط§ط­ ط§ظ„طھط­ظ‚ظ‚ ط§ظ„ظ…ط¹طھظ…ط¯. ظٹط±ط¬ظ‰ ط§ظ„طھظˆط§طµظ„ ظ…ط¹ ط§ظ„ط¯ط¹ظ….", "ط§ظ„طھط±ط®ظٹطµ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            ' Read from the local database before the request so company fields travel with the
            ' registration; a database failure sends empty fields.
            Dim companyProfile As LocalCompanyProfile = GetLocalCompanyProfile()

            Dim reqObj As New RegisterRequest() With {
                .OrgName = orgName,
                .Responsible = responsible,
                .Mobile = mobile,
                .Address = address,
                .ActivationUserName = If(activationUserName, "").Trim(),
                .ActivationPassword = If(activationPassword, ""),
                .CompanyName = companyProfile.CompanyName,
                .CompanyContactNo = companyProfile.ContactNo,
                .CompanyEmailId = companyProfile.EmailId,
                .CompanyTin = companyProfile.Tin,
                .CompanyStNo = companyProfile.StNo,
                .CompanyCin = companyProfile.Cin,
                .CpuId = GetCpuId(),
                .BaseBoardSerial = GetBaseBoardSerial(),
                .DiskSerial = GetDiskSerial(),
                .DeviceName = Environment.MachineName,
                .AppName = LicenseProgramName,
                .AppVersion = Windows.Forms.Application.ProductVersion
            }

            Dim json As String = JsonConvert.SerializeObject(reqObj)

            Using http = CreateLicenseHttpClient()
                http.Timeout = TimeSpan.FromSeconds(12)
                Dim content As New StringContent(json, Encoding.UTF8, "application/json")
                Dim url As String = base & "/api/license/register"
                Dim resp As HttpResponseMessage = http.PostAsync(url, content).GetAwaiter().GetResult()
                ' The body is read before the status check so a failure message can include the
                ' server's own text.
                Dim respText As String = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult()

                If Not resp.IsSuccessStatusCode Then
                    MessageBox.Show("فشل التسجيل على السيرفر: " & respText, "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

                Dim r As RegisterResponse = JsonConvert.DeserializeObject(Of RegisterResponse)(respText)
                If r Is Nothing OrElse String.IsNullOrWhiteSpace(r.ClientId) Then
                    MessageBox.Show("رد غير صالح من السيرفر.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

                If String.IsNullOrWhiteSpace(GetPublicKeyXml()) Then Return False
                If String.IsNullOrWhiteSpace(r.LicenseToken) Then
                    MessageBox.Show("السيرفر لم يُصدر تصريح تشغيل موقّعًا.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

                Dim verifiedPayload As LicenseTokenPayload = Nothing
                Dim verifiedExpUtc As DateTime
                If Not TryParseAndVerifyToken(r.LicenseToken, verifiedPayload, verifiedExpUtc) Then
                    MessageBox.Show("تعذر التحقق من توقيع تصريح التشغيل الصادر من السيرفر.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
                If Not String.Equals(verifiedPayload.ClientId, r.ClientId, StringComparison.OrdinalIgnoreCase) Then
                    MessageBox.Show("تصريح التشغيل لا يطابق رقم العميل الصادر من السيرفر.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
                If Not String.Equals(If(verifiedPayload.ProgramName, "").Trim(), LicenseProgramName, StringComparison.OrdinalIgnoreCase) Then
                    MessageBox.Show("تصريح التشغيل صادر لبرنامج مختلف عن TorreVel.", "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
                If verifiedPayload.Blocked OrElse verifiedExpUtc <= DateTime.UtcNow Then Return False
                Dim verifiedOfflineValidUntilUtc As DateTime
                If Not ParseUtc(verifiedPayload.OfflineValidUntilUtc, verifiedOfflineValidUntilUtc) OrElse verifiedOfflineValidUntilUtc <= DateTime.UtcNow Then Return False

                ' Written only after the token has passed every check, so a rejected registration
                ' leaves the stored contact fields unchanged.
                My.Settings.ClientOrgName = orgName
                My.Settings.ClientResponsible = responsible
                My.Settings.ClientMobile = mobile
                My.Settings.ClientAddress = address

                ' Client id is stored before the token so TryGetVerifiedLicenseStatus, which
                ' compares the two, finds them matching once the token is saved.
                SetLicenseClientId(r.ClientId)
                SetLicenseExpiresAtUtcValue(verifiedExpUtc.ToString("O", CultureInfo.InvariantCulture))
                SetSupportValues(r.SupportPhone, r.SupportWhatsApp, r.Message)
                If Not String.IsNullOrWhiteSpace(r.LicenseToken) Then SaveLicenseTokenProtected(r.LicenseToken)
                MarkSuccessfulServerContact()

                My.Settings.Save()

                If companyProfile.HasAnyValue Then
                    ' The sync result is ignored; registration already succeeded.
                    SyncCompanyProfile(companyProfile.CompanyName, companyProfile.Address, companyProfile.ContactNo, companyProfile.EmailId, companyProfile.Tin, companyProfile.StNo, companyProfile.Cin)
                End If

                Return True
            End Using

        Catch ex As Exception
            MessageBox.Show(GetRegistrationFailureMessage(ex), "الترخيص", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' التحقق من يوزر الصلاحية (support user) على سيرفر التراخيص. مطلوب لكل العمليات الحساسة.
    ''' يحتاج إنترنت، ولا يعتمد على كاش محلي. purpose اختياري ويُرسَل للسيرفر.
    ''' </summary>
    Public Shared Function VerifySupportCredentials(ByVal userName As String, ByVal password As String, ByVal purpose As String, ByRef errorMessage As String) As Boolean
        errorMessage = ""
        Try
            EnsureTls12()
            Dim base As String = Nothing
            If Not TryValidateBaseUrl(base, False) Then
                errorMessage = "رابط سيرفر الترخيص غير صالح."
                Return False
            End If
            Dim request As New SupportVerifyRequest() With {
                .ActivationUsername = If(userName, "").Trim(),
                .ActivationPassword = If(password, ""),
                .ClientId = LicenseService.GetLicenseClientId(),
                .Purpose = purpose
            }
            Using http = CreateLicenseHttpClient()
                http.Timeout = TimeSpan.FromSeconds(12)
                Dim content As New StringContent(JsonConvert.SerializeObject(request), Encoding.UTF8, "application/json")
                Using resp = http.PostAsync(base & "/api/license/support-verify", content).GetAwaiter().GetResult()
                    If resp.IsSuccessStatusCode Then Return True
                    Select Case CInt(resp.StatusCode)
                        Case 401 : errorMessage = "اسم المستخدم أو كلمة المرور غير صحيحة."
                        Case 429 : errorMessage = "محاولات كثيرة. انتظر 5 دقائق ثم حاول مرة أخرى."
                        Case 404 : errorMessage = "سيرفر الترخيص لم يتم تحديثه بعد لدعم هذا التحقق."
                        Case Else : errorMessage = "رد غير متوقع من سيرفر الترخيص (" & CInt(resp.StatusCode).ToString() & ")."
                    End Select
                    Return False
                End Using
            End Using
        Catch ex As Exception
            errorMessage = "تعذر الاتصال بسيرفر الترخيص. التحقق يحتاج إنترنت." & vbCrLf & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks the exception chain from outermost to innermost, collecting one "Type: message" line
    ''' each. A WebException status picks the friendly text and an inner one overwrites an outer
    ''' one; AuthenticationException and TaskCanceledException only fill it when still empty.
    ''' Example: an HttpRequestException wrapping a WebException with NameResolutionFailure gives
    ''' two detail lines and the DNS/proxy text. The server URL and the handler's last TLS
    ''' diagnostic are appended.
    ''' </summary>
    Friend Shared Function GetRegistrationFailureMessage(ByVal errorValue As Exception) As String
        Dim current As Exception = errorValue
        Dim friendly As String = ""
        Dim details As New List(Of String)()
        Do While current IsNot Nothing
            details.Add(current.GetType().Name & ": " & current.Message)
            Dim webEx As WebException = TryCast(current, WebException)
            If webEx IsNot Nothing Then
                Select Case webEx.Status
                    Case WebExceptionStatus.TrustFailure
                        friendly = "تعذر التحقق من شهادة سيرفر الترخيص. راجع تاريخ ووقت الجهاز وتحديثات شهادات ويندوز، وصلاحية شهادة السيرفر."
                    Case WebExceptionStatus.SecureChannelFailure
                        friendly = "تعذر إنشاء اتصال آمن TLS 1.2. راجع تحديثات ويندوز و.NET Framework وإعدادات الاتصال الآمن على الجهاز والسيرفر."
                    Case WebExceptionStatus.NameResolutionFailure, WebExceptionStatus.ProxyNameResolutionFailure
                        friendly = "تعذر الوصول إلى عنوان السيرفر أو البروكسي. راجع إعدادات الشبكة وDNS والبروكسي."
                    Case WebExceptionStatus.ConnectFailure
                        friendly = "تعذر الاتصال بسيرفر الترخيص. راجع الإنترنت والجدار الناري وإتاحة منفذ HTTPS على السيرفر."
                    Case WebExceptionStatus.Timeout
                        friendly = "انتهت مهلة الاتصال بسيرفر الترخيص. راجع الاتصال ثم حاول مرة أخرى."
                End Select
            End If
            If TypeOf current Is AuthenticationException AndAlso friendly = "" Then friendly = "فشل التحقق من الاتصال الآمن. راجع تاريخ الجهاز وشهادة السيرفر وتحديثات ويندوز."
            If TypeOf current Is TaskCanceledException AndAlso friendly = "" Then friendly = "انتهت مهلة طلب التسجيل أو أُلغي الطلب. راجع الاتصال قبل إعادة المحاولة."
            current = current.InnerException
        Loop
        If friendly = "" Then friendly = "تعذر إتمام التسجيل. أرسل تفاصيل الخطأ التالية للدعم لتحديد السبب."
        Return "فشل التسجيل: " & friendly & vbCrLf & vbCrLf & "السيرفر: " & GetEffectiveServerUrl() & vbCrLf & "تفاصيل الخطأ:" & vbCrLf & String.Join(vbCrLf, details) & vbCrLf & LicenseHttpHandler.LastTlsDiagnostic
    End Function

    ''' <summary>
    ''' Reads the company row with the lowest ID, trimming each column and turning NULL into ""; a
    ''' missing row, connection or query failure returns an all-Nothing profile, which HasAnyValue
    ''' reports as empty.
    ''' </summary>
    Private Shared Function GetLocalCompanyProfile() As LocalCompanyProfile
        Dim profile As LocalCompanyProfile = New LocalCompanyProfile()
        Try
            Using con As New SqlConnection(ModCS.cs)
                con.Open()
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(CompanyName), RTRIM(Address), RTRIM(ContactNo), RTRIM(EmailID), RTRIM(TIN), RTRIM(STNo), RTRIM(CIN) FROM Company ORDER BY ID", con)
                    Using rdr As SqlDataReader = cmd.ExecuteReader()
                        If rdr.Read() Then
                            profile.CompanyName = If(rdr.IsDBNull(0), "", rdr.GetString(0).Trim())
                            profile.Address = If(rdr.IsDBNull(1), "", rdr.GetString(1).Trim())
                            profile.ContactNo = If(rdr.IsDBNull(2), "", rdr.GetString(2).Trim())
                            profile.EmailId = If(rdr.IsDBNull(3), "", rdr.GetString(3).Trim())
                            profile.Tin = If(rdr.IsDBNull(4), "", rdr.GetString(4).Trim())
                            profile.StNo = If(rdr.IsDBNull(5), "", rdr.GetString(5).Trim())
                            profile.Cin = If(rdr.IsDBNull(6), "", rdr.GetString(6).Trim())
                        End If
                    End Using
                End Using
            End Using
        Catch
        End Try
        Return profile
    End Function

    ''' <summary>
    ''' Shape of the JSON state file; all instants are ISO strings read through ParseUtc, and
    ''' DeviceDiskSerial records which disk the token was issued for.
    ''' </summary>
    Private Class LocalLicenseState
        Public Property LicenseClientId As String
        Public Property LicenseExpiresAtUtc As String
        Public Property LicenseToken As String
        Public Property LicenseLastCheckedInvoiceId As Integer
        Public Property LicenseLastServerCheckUtc As String
        Public Property LicenseLastMonthlyCheckPeriod As String
        Public Property LicenseServerUrl As String
        Public Property SupportPhone As String
        Public Property SupportWhatsApp As String
        Public Property SupportMessage As String
        Public Property DeviceDiskSerial As String
    End Class

    ''' <summary>
    ''' Signed token payload; the JsonProperty names must match the server's camel-case keys exactly
    ''' because the signature covers those bytes as sent.
    ''' </summary>
    Private Class LicenseTokenPayload
        <JsonProperty("ver")> Public Property Ver As Integer
        <JsonProperty("clientId")> Public Property ClientId As String
        <JsonProperty("programName")> Public Property ProgramName As String
        <JsonProperty("expUtc")> Public Property ExpUtc As String
        <JsonProperty("deviceHash")> Public Property DeviceHash As String
        <JsonProperty("blocked")> Public Property Blocked As Boolean
        <JsonProperty("issuedAtUtc")> Public Property IssuedAtUtc As String
        <JsonProperty("offlineValidUntilUtc")> Public Property OfflineValidUntilUtc As String
    End Class

    ''' <summary>
    ''' Reply from the recover endpoint; DiskSerial names which of the sent candidates the server
    ''' matched.
    ''' </summary>
    Private Class LicenseRecoveryResponse
        Public Property ClientId As String
        Public Property ExpiresAtUtc As String
        Public Property LicenseToken As String
        Public Property DiskSerial As String
        Public Property SupportPhone As String
        Public Property SupportWhatsApp As String
        Public Property Message As String
    End Class

    Private Class SupportVerifyRequest
        Public Property ActivationUsername As String
        Public Property ActivationPassword As String
        Public Property ClientId As String
        Public Property Purpose As String
    End Class

    ''' <summary>
    ''' Registration body: contact details, optional activation credentials, the local company
    ''' profile and device fingerprints.
    ''' </summary>
    Private Class RegisterRequest
        Public Property OrgName As String
        Public Property Responsible As String
        Public Property Mobile As String
        Public Property Address As String
        Public Property ActivationUserName As String
        Public Property ActivationPassword As String
        Public Property CompanyName As String
        Public Property CompanyContactNo As String
        Public Property CompanyEmailId As String
        Public Property CompanyTin As String
        Public Property CompanyStNo As String
        Public Property CompanyCin As String
        Public Property CpuId As String
        Public Property DiskSerial As String
        Public Property BaseBoardSerial As String
        Public Property DeviceName As String
        Public Property AppName As String
        Public Property AppVersion As String
    End Class

    Private Class RegisterResponse
        Public Property ClientId As String
        Public Property ExpiresAtUtc As String
        Public Property SupportPhone As String
        Public Property SupportWhatsApp As String
        Public Property Message As String
        Public Property LicenseToken As String
    End Class

    Private Class LicenseCheckRequest
        Public Property ClientId As String
        Public Property InvoiceId As Integer
        Public Property CpuId As String
        Public Property DiskSerial As String
        Public Property BaseBoardSerial As String
        Public Property DeviceName As String
        Public Property AppName As String
        Public Property AppVersion As String
    End Class

    ''' <summary>
    ''' Reply from the check endpoint; only LicenseToken is trusted for license decisions, while
    ''' IsBlocked can additionally stop the check.
    ''' </summary>
    Private Class LicenseCheckResponse
        Public Property ExpiresAtUtc As String
        Public Property SupportPhone As String
        Public Property SupportWhatsApp As String
        Public Property Message As String
        Public Property IsBlocked As Boolean
        Public Property LicenseToken As String
    End Class

    Private Class ClientProfileSyncRequest
        Public Property ClientId As String
        Public Property CompanyName As String
        Public Property Address As String
        Public Property ContactNo As String
        Public Property EmailId As String
        Public Property Tin As String
        Public Property StNo As String
        Public Property Cin As String
    End Class

    ''' <summary>
    ''' Company details read from the local database for registration and profile sync.
    ''' </summary>
    Private Structure LocalCompanyProfile
        Public Property CompanyName As String
        Public Property Address As String
        Public Property ContactNo As String
        Public Property EmailId As String
        Public Property Tin As String
        Public Property StNo As String
        Public Property Cin As String

        ''' <summary>
        ''' True when at least one field has non-whitespace text, i.e. the profile is worth sending.
        ''' </summary>
        Public ReadOnly Property HasAnyValue As Boolean
            Get
                Return Not (String.IsNullOrWhiteSpace(CompanyName) _
                            AndAlso String.IsNullOrWhiteSpace(Address) _
                            AndAlso String.IsNullOrWhiteSpace(ContactNo) _
                            AndAlso String.IsNullOrWhiteSpace(EmailId) _
                            AndAlso String.IsNullOrWhiteSpace(Tin) _
                            AndAlso String.IsNullOrWhiteSpace(StNo) _
                            AndAlso String.IsNullOrWhiteSpace(Cin))
            End Get
        End Property
    End Structure

End Class
