''' <summary>
''' Sets a form's icon to a copy of the icon associated with this assembly's file, extracted once on
''' first use.
''' </summary>
Module AppBranding
    Private ReadOnly BrandIcon As New Lazy(Of Icon)(
        Function()
            Return Icon.ExtractAssociatedIcon(GetType(AppBranding).Assembly.Location)
        End Function)

    Public Sub Apply(window As Form)
        If BrandIcon.Value IsNot Nothing Then window.Icon = CType(BrandIcon.Value.Clone(), Icon)
    End Sub
End Module
