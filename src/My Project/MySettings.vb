Namespace My
    Partial Friend NotInheritable Class MySettings
        ' The typed DataSets' table adapters connect with SIS_DBConnectionString1, an application
        ' setting. It follows the program's working connection (ModCS.cs); its default stays only
        ' while no working connection is set.
        Default Public Overrides Property Item(ByVal propertyName As String) As Object
            Get
                If propertyName = "SIS_DBConnectionString1" AndAlso ModCS.cs <> "" Then Return ModCS.cs
                Return MyBase.Item(propertyName)
            End Get
            Set(ByVal value As Object)
                MyBase.Item(propertyName) = value
            End Set
        End Property
    End Class
End Namespace
