' Stand-in for CrystalDecisions.Shared (Crystal Reports, not to be had here): the logon types the
' program fills for each report table, and the types its generated report classes name.
Namespace Global.CrystalDecisions.[Shared]

    Public Class ConnectionInfo
        Public Property ServerName As String = ""
        Public Property DatabaseName As String = ""
        Public Property UserID As String = ""
        Public Property Password As String = ""
        Public Property IntegratedSecurity As Boolean
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo()
    End Class

    Public Interface IParameterField
    End Interface

    Public Class RequestContext
    End Class

    Public Class ExportOptions
    End Class

End Namespace
