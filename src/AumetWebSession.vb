' Defines the exception type that client failures are reported with, and a small record of
' pharmacy id, coverage area and cart id kept in the app settings file under one section. Load
' reads the stored values. Remember writes only the values that are given and differ from what is
' stored, then raises the shared Changed event when at least one write happened.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json

''' <summary>
''' Code holds a short machine-readable reason such as network, auth or bad_json, while Message
''' carries the user-facing text.
''' </summary>
Public Class AumetNativeException
    Inherits Exception

    Public Sub New(code As String, message As String)
        MyBase.New(message)
        Me.Code = code
    End Sub

    Public ReadOnly Property Code As String

End Class

Public NotInheritable Class AumetWebSession

    Private Const Section As String = "AumetWebSession"

    Public Property PharmacyId As Integer
    Public Property CoverageArea As String = ""
    Public Property CartId As Long

    Public Shared Event Changed()

    Public Shared Function Load() As AumetWebSession
        Dim session As New AumetWebSession()
        Try
            AppRuntimeSettings.EnsureAppSettingsFile()
            session.PharmacyId = AppRuntimeSettings.GetIntegerSetting(Section, "PharmacyId", 0)
            session.CoverageArea = AppRuntimeSettings.GetSettingValue(Section, "CoverageArea", "").Trim()
            ' Settings failures are swallowed, so Load always returns a session; values not yet
            ' read keep their defaults of 0 or empty, and an unparsable CartId becomes 0.
            Long.TryParse(AppRuntimeSettings.GetSettingValue(Section, "CartId", "0"), session.CartId)
        Catch
        End Try
        Return session
    End Function

    ''' <summary>
    ''' Zero or blank arguments mean leave unchanged, so this can set values but never clear them;
    ''' CoverageArea is compared and stored trimmed.
    ''' </summary>
    Public Shared Sub Remember(Optional pharmacyId As Integer = 0, Optional coverageArea As String = Nothing, Optional cartId As Long = 0)
        Dim current = Load()
        Dim hasChanged As Boolean = False

        Try
            AppRuntimeSettings.EnsureAppSettingsFile()

            If pharmacyId > 0 AndAlso pharmacyId <> current.PharmacyId Then
                AppRuntimeSettings.SetSettingValue(Section, "PharmacyId", pharmacyId.ToString(Globalization.CultureInfo.InvariantCulture))
                hasChanged = True
            End If

            If Not String.IsNullOrWhiteSpace(coverageArea) AndAlso coverageArea.Trim() <> current.CoverageArea Then
                AppRuntimeSettings.SetSettingValue(Section, "CoverageArea", coverageArea.Trim())
                hasChanged = True
            End If

            If cartId > 0 AndAlso cartId <> current.CartId Then
                AppRuntimeSettings.SetSettingValue(Section, "CartId", cartId.ToString(Globalization.CultureInfo.InvariantCulture))
                hasChanged = True
            End If
        Catch
        End Try

        ' A failed write is swallowed, but the event still fires if an earlier write in the same
        ' call succeeded.
        If hasChanged Then
            RaiseEvent Changed()
        End If
    End Sub

    Public ReadOnly Property IsReadyForPrices As Boolean
        Get
            ' True only when both filters that OffersAsync takes are present; CartId is not
            ' required.
            Return PharmacyId > 0 AndAlso CoverageArea <> ""
        End Get
    End Property

End Class
