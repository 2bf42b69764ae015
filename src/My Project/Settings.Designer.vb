Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DBConnectionString() As String
            Get
                Return CType(Me("DBConnectionString"), String)
            End Get
            Set(value As String)
                Me("DBConnectionString") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ServerCn() As String
            Get
                Return CType(Me("ServerCn"), String)
            End Get
            Set(value As String)
                Me("ServerCn") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Server_Name() As String
            Get
                Return CType(Me("Server_Name"), String)
            End Get
            Set(value As String)
                Me("Server_Name") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DATABASE() As String
            Get
                Return CType(Me("DATABASE"), String)
            End Get
            Set(value As String)
                Me("DATABASE") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Name_SA() As String
            Get
                Return CType(Me("Name_SA"), String)
            End Get
            Set(value As String)
                Me("Name_SA") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Pas_SA() As String
            Get
                Return CType(Me("Pas_SA"), String)
            End Get
            Set(value As String)
                Me("Pas_SA") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property user() As String
            Get
                Return CType(Me("user"), String)
            End Get
            Set(value As String)
                Me("user") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LicenseClientId() As String
            Get
                Return CType(Me("LicenseClientId"), String)
            End Get
            Set(value As String)
                Me("LicenseClientId") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LicenseExpiresAtUtc() As String
            Get
                Return CType(Me("LicenseExpiresAtUtc"), String)
            End Get
            Set(value As String)
                Me("LicenseExpiresAtUtc") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property LicenseLastCheckedInvoiceId() As Integer
            Get
                Return CType(Me("LicenseLastCheckedInvoiceId"), Integer)
            End Get
            Set(value As Integer)
                Me("LicenseLastCheckedInvoiceId") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LicenseServerUrl() As String
            Get
                Return CType(Me("LicenseServerUrl"), String)
            End Get
            Set(value As String)
                Me("LicenseServerUrl") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LicenseTokenProtected() As String
            Get
                Return CType(Me("LicenseTokenProtected"), String)
            End Get
            Set(value As String)
                Me("LicenseTokenProtected") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SupportPhone() As String
            Get
                Return CType(Me("SupportPhone"), String)
            End Get
            Set(value As String)
                Me("SupportPhone") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SupportWhatsApp() As String
            Get
                Return CType(Me("SupportWhatsApp"), String)
            End Get
            Set(value As String)
                Me("SupportWhatsApp") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SupportMessage() As String
            Get
                Return CType(Me("SupportMessage"), String)
            End Get
            Set(value As String)
                Me("SupportMessage") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ClientOrgName() As String
            Get
                Return CType(Me("ClientOrgName"), String)
            End Get
            Set(value As String)
                Me("ClientOrgName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ClientResponsible() As String
            Get
                Return CType(Me("ClientResponsible"), String)
            End Get
            Set(value As String)
                Me("ClientResponsible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ClientMobile() As String
            Get
                Return CType(Me("ClientMobile"), String)
            End Get
            Set(value As String)
                Me("ClientMobile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ClientAddress() As String
            Get
                Return CType(Me("ClientAddress"), String)
            End Get
            Set(value As String)
                Me("ClientAddress") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),
         Global.System.Configuration.DefaultSettingValueAttribute("Data Source=.\SQLEXPRESS;Initial Catalog=INV_DB;Integrated Security=True")>
        Public ReadOnly Property SIS_DBConnectionString1() As String
            Get
                Return CType(Me("SIS_DBConnectionString1"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Sales_and_Inventory_System.My.MySettings
            Get
                Return Global.Sales_and_Inventory_System.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
