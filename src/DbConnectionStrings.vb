''' <summary>
''' Reads the parts of a connection string and builds connection strings from parts.
''' </summary>
Friend NotInheritable Class DbConnectionStrings

    Private Sub New()
    End Sub

    Friend Shared Function ExcelConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal password As String, ByVal extended As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function DatabaseConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal password As String, ByVal extended As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function Server(ByVal connectionString As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function Port(ByVal connectionString As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function Database(ByVal connectionString As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function FileName(ByVal connectionString As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function UserName(ByVal connectionString As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function Password(ByVal connectionString As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function CodePage(ByVal connectionString As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function IntergatedSecurity(ByVal connectionString As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function Encrypt(ByVal connectionString As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function Trust(ByVal connectionString As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function AddPort(ByVal server As String, ByVal port As String, ByVal portDelimiter As String) As String
        Throw New NotImplementedException()
    End Function
End Class
