Partial Public Class frmCompany
    ''' <summary>
    ''' Runs the company screen's schema step and first read of its settings ahead of its first
    ''' open, so that open does not wait for them.
    ''' </summary>
    Public Shared Sub PrewarmForFirstOpen()
        CompanySettingsHelper.GetCompanySettings(cs)
    End Sub
End Class
