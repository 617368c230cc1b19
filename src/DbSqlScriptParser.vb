''' <summary>
''' Splits a script into the commands that are sent to the server one by one.
''' </summary>
Friend NotInheritable Class DbSqlScriptParser

    Private Sub New()
    End Sub

    Friend Shared Function ParseStandardScriptToCommands(ByVal script As String, ByVal batchTerminator As String, ByVal printCommand As String) As IList(Of DbExecuteCommand)
        Throw New NotImplementedException()
    End Function

    Friend Shared Function ParsePostgreSqlScriptToCommands(ByVal script As String, ByVal batchTerminator As String, ByVal printCommand As String) As IList(Of DbExecuteCommand)
        Throw New NotImplementedException()
    End Function

    Friend Shared Function ParseOracleScriptToCommands(ByVal script As String) As IList(Of DbExecuteCommand)
        Throw New NotImplementedException()
    End Function
End Class
