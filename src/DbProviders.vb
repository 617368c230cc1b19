''' <summary>
''' The known providers, and the provider of a connection string or of a configured provider
''' name.
''' </summary>
Friend NotInheritable Class DbProviders

    Private Sub New()
    End Sub

    Friend Shared ReadOnly Property NotInitializedProvider As DbProvider
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Friend Shared ReadOnly Property SqlServerNetProvider As DbProvider
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Friend Shared ReadOnly Property NuoDbNetProvider As DbProvider
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Friend Shared Function GetProvider(ByVal connectionString As String) As DbProvider
        Throw New NotImplementedException()
    End Function

    Friend Shared Function GetProvider(ByVal providerName As String, ByVal connectionString As String) As DbProvider
        Throw New NotImplementedException()
    End Function
End Class
