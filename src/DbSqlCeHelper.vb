''' <summary>
''' Runs the SQL Server Compact engine operations of the provider the code names.
''' </summary>
Friend NotInheritable Class DbSqlCeHelper

    Private Sub New()
    End Sub

    Friend Shared Function CreateDatabase(ByVal providerName As String, ByVal connectionString As String, ByRef errorMessage As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function ExecuteEngineCommand(ByVal providerName As String, ByVal connectionString As String, ByVal command As String, ByRef errorMessage As String) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
