Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Linq

''' <summary>
''' Keeps a reference-counted pool of shared DbConnection objects and builds new connections. It
''' creates each connection through the provider factory first and falls back to guessing the
''' connection type from the connection string.
''' </summary>
Friend NotInheritable Class DbConnectionManager


    ''' <summary>
    ''' Guards both dictionaries below. They are always read and changed together under this lock,
    ''' so a key and its connection never get out of step.
    ''' </summary>
    Private Shared ConnectionLock As Object = New Object()

    ''' <summary>
    ''' Maps the sharing key (provider name, a NUL character, then the connection string as the
    ''' caller passed it) to the one shared connection. Keys are compared ignoring case.
    ''' </summary>
    Private Shared ConnectionsByStrings As New Dictionary(Of String, DbConnection)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Reverse map from a shared connection to its use count and its key, so CloseConnection can
    ''' find and remove the matching ConnectionsByStrings entry.
    ''' </summary>
    Private Shared Connections As New Dictionary(Of DbConnection, ConnectionData)


    Private Shared _KeepConnectionOpened As Boolean = False
    ''' <summary>
    ''' While True, the last CloseConnection on a shared connection only drops its count to zero and
    ''' leaves it pooled for reuse.
    ''' </summary>
    Friend Shared Property KeepConnectionOpened As Boolean
        Get
            Return _KeepConnectionOpened
        End Get
        Set(value As Boolean)
            _KeepConnectionOpened = value
            ' Turning the option off closes the connections currently held at count zero.
            ' Connections still in use keep their counts and are closed by their last
            ' CloseConnection.
            If value = False Then
                CloseSharedConnections()
            End If
        End Set
    End Property


    Public Sub New()
    End Sub


    ''' <summary>
    ''' When canShare is False, the caller gets a private connection that is never pooled. Otherwise
    ''' callers with the same provider name and the same connection string share one instance, and
    ''' each call adds one to its use count.
    ''' </summary>
    Friend Shared Function CreateDbConnection(provider As DbProvider, connectionString As String, _
                                              connectionTimeout As Integer, canShare As Boolean) As DbConnection
        ' crea una nuova istanza della connessione
        Dim newconnectionString As String = PrepareConnectionString(provider, connectionString, connectionTimeout)
        If Not canShare Then
            Return CreateDbConnection(provider, newconnectionString, connectionTimeout)
        End If

        ' riusa la connessione se possibile
        Dim key As String = provider.ProviderName + ControlChars.NullChar + connectionString
        Dim connection As DbConnection = Nothing
        SyncLock ConnectionLock
            If Not ConnectionsByStrings.TryGetValue(key, connection) Then
                ' crea la nuova connessione
                connection = CreateDbConnection(provider, newconnectionString, connectionTimeout)
                ' A failed creation is not registered, so the next call with the same key tries
                ' again.
                If connection Is Nothing Then
                    Return connection
                End If
                ConnectionsByStrings(key) = connection
                Connections(connection) = New ConnectionData(key)
            Else
                ' Reuse example: two calls with the same key leave the count at 2, and each must
                ' be matched by one CloseConnection.
                Connections(connection).AddCount()
            End If
        End SyncLock
        Return connection
    End Function

    ''' <summary>
    ''' Keeps trying to open until the connection is open. After a failure, the branch taken depends
    ''' on DbLastExecuteStatus.LastStatus as left by ProcessException. Each ByRef flag is cleared
    ''' after its correction, so each correction is tried at most once, and the caller learns which
    ''' options were dropped.
    ''' </summary>
    Friend Shared Function OpenConnection(provider As DbProvider, connection As DbConnection, _
                                          ByRef encrypt As Boolean, _
                                          ByRef trustServerCertificate As Boolean) As Boolean
        ' apre la connessione
        Do While connection.State <> ConnectionState.Open
            Try
                connection.Open()
                Return True
            Catch ex As Exception
                DbSqlException.ProcessException(ex, provider, True)
                If DbLastExecuteStatus.LastStatus = DbExecuteStatus.EncryptionNotSupported Then
                    ' Retries only if the caller allowed it and an encryption option was actually
                    ' removed from the connection string.
                    If encrypt AndAlso CorrectConnectionEncrypt(connection) Then
                        encrypt = False
                        Continue Do
                    End If
                End If
                If DbLastExecuteStatus.LastStatus = DbExecuteStatus.CertificateNotTrusted Then
                    If trustServerCertificate AndAlso CorrectConnectionCertificate(connection) Then
                        trustServerCertificate = False
                        Continue Do
                    End If
                End If
                ' Rethrowing keeps the original stack trace. All other failures are reported only
                ' through the False result.
                If DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnhandledException Then
                    Throw
                End If
                Return False
            End Try
        Loop

        ' connessione già aperta
        Return True
    End Function

    ''' <summary>
    ''' Example with KeepConnectionOpened False: count 2 → the first close leaves 1, and the second
    ''' close unregisters and closes the connection. With KeepConnectionOpened True, the second
    ''' close leaves 0 and the connection stays pooled.
    ''' </summary>
    Friend Shared Sub CloseConnection(connection As DbConnection)
        If connection Is Nothing Then
            Return
        End If

        Dim d As ConnectionData = Nothing
        SyncLock ConnectionLock
            ' A connection missing from the map was created unshared, so it goes straight to Close
            ' below.
            If Not Connections.TryGetValue(connection, d) Then
                ' canShare è false
            ElseIf KeepConnectionOpened OrElse d.Count > 1 Then
                ' la connessione deve rimanere aperta
                Connections(connection).DecCount()
                Return
            Else
                ' la connessione può essere chiusa
                ConnectionsByStrings.Remove(d.ConnectionStringID)
                Connections.Remove(connection)
            End If
        End SyncLock

        ' la connessione non è riusabile
        If connection.State <> ConnectionState.Closed Then
            ' Closing happens outside the lock, so a slow Close does not block other threads that
            ' are creating or releasing connections.
            connection.Close()
        End If
    End Sub

    ''' <summary>
    ''' Gathers the idle (count zero) connections and unregisters them while holding the lock, then
    ''' closes them after releasing it.
    ''' </summary>
    Private Shared Sub CloseSharedConnections()

        Dim l As New List(Of DbConnection)
        SyncLock ConnectionLock
            ' ToArray takes a snapshot, so entries can be removed from Connections inside the
            ' loop.
            For Each kv In Connections.ToArray()
                If kv.Value.Count = 0 Then
                    ' la connessione deve essere chiusa
                    l.Add(kv.Key)
                    ConnectionsByStrings.Remove(kv.Value.ConnectionStringID)
                    Connections.Remove(kv.Key)
                End If
            Next
        End SyncLock

        Dim connection As DbConnection
        For i As Integer = 0 To l.Count - 1
            connection = l(i)
            If connection.State <> ConnectionState.Closed Then
                connection.Close()
            End If
            connection = Nothing
        Next
        l.Clear()
    End Sub

    ''' <summary>
    ''' Use count and key of a shared connection. It starts at 1 for the creating caller and is
    ''' changed only under ConnectionLock.
    ''' </summary>
    Private Class ConnectionData
        Property Count As Integer
        Property ConnectionStringID As String

        Sub New(connectionStringID As String)
            Me.ConnectionStringID = connectionStringID
            Me.Count = 1
        End Sub

        Sub AddCount()
            Me.Count += 1
        End Sub

        Sub DecCount()
            Me.Count -= 1
        End Sub
    End Class

#Region " CreateDbConnection "

    ''' <summary>
    ''' Tries the registered provider factory first. If no factory can be found or the string is
    ''' rejected, it picks a connection class from the connection string itself.
    ''' </summary>
    Friend Shared Function CreateDbConnection(provider As DbProvider, connectionString As String, connectionTimeout As Integer) As DbConnection
        Dim connection As DbConnection = Nothing
        connection = CreateDbConnectionByFactory(provider, connectionString)
        If connection IsNot Nothing Then
            Return connection
        End If
        connection = CreateDbConnectionByConnectionString(provider, connectionString)
        If connection Is Nothing Then
            Return Nothing
        End If
        ' Only the fallback path sets the timeout here. OdbcConnection exposes a settable
        ' ConnectionTimeout, while the timeout for the other types is written into the string by
        ' PrepareConnectionString.
        If connection.State <> ConnectionState.Open AndAlso connectionTimeout > -1 Then
            Dim cn As System.Data.Odbc.OdbcConnection = TryCast(connection, System.Data.Odbc.OdbcConnection)
            If cn IsNot Nothing Then
                cn.ConnectionTimeout = connectionTimeout
            End If
        End If
        If connection IsNot Nothing Then
            Return connection
        End If
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
        Return Nothing
    End Function

    ''' <summary>
    ''' Expected lookup failures (DbException, ArgumentException) keep their message and end as
    ''' UnknownProviderName with Nothing returned. Any other exception is shown in a message box and
    ''' rethrown.
    ''' </summary>
    Private Shared Function GetFactory(provider As DbProvider) As DbProviderFactory
        Try
            Return DbProviderFactories.GetFactory(provider.ProviderName)
        Catch ex1 As DbException
            DbLastExecuteStatus.LastMessage = ex1.Message
        Catch ex2 As ArgumentException
            DbLastExecuteStatus.LastMessage = ex2.Message
        Catch ex As Exception
            MsgBox(ex.GetType().ToString() + ":" + vbCrLf + ex.Message, MsgBoxStyle.Critical)
            Throw
        End Try
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnknownProviderName
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing either when the provider has no factory or when the connection string is
    ''' rejected. In the second case a half-built connection is disposed and the status becomes
    ''' BadConnectionString.
    ''' </summary>
    Private Shared Function CreateDbConnectionByFactory(provider As DbProvider, connectionString As String) As DbConnection
        Dim factory As DbProviderFactory = GetFactory(provider)
        If factory Is Nothing Then
            Return Nothing
        End If

        Dim connection As DbConnection = Nothing
        Try
            connection = factory.CreateConnection()
            connection.ConnectionString = connectionString
            Return connection
        Catch ex1 As DbException
            DbLastExecuteStatus.LastMessage = ex1.Message
        Catch ex2 As ArgumentException
            DbLastExecuteStatus.LastMessage = ex2.Message
        Catch ex As Exception
            MsgBox(ex.GetType().ToString() + ":" + vbCrLf + ex.Message, MsgBoxStyle.Critical)
            Throw
        End Try

        If connection IsNot Nothing Then
            connection.Dispose()
            connection = Nothing
        End If
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.BadConnectionString
        Return Nothing
    End Function



    ''' <summary>
    ''' Chooses the class from the start of the string: "Provider=" gives OleDb, "Driver=" or "DSN="
    ''' gives Odbc, and otherwise a SqlServer server type gives SqlClient. Any other string gives
    ''' Nothing with the status left unchanged.
    ''' </summary>
    Private Shared Function CreateDbConnectionByConnectionString(provider As DbProvider, connectionString As String) As DbConnection
        Dim result As DbConnection = Nothing
        Dim connection As DbConnection = Nothing
        Try
            If connectionString.StartsWith("Provider=", StringComparison.OrdinalIgnoreCase) Then
                connection = New System.Data.OleDb.OleDbConnection(connectionString)
            ElseIf connectionString.StartsWith("Driver=", StringComparison.OrdinalIgnoreCase) Then
                connection = New System.Data.Odbc.OdbcConnection(connectionString)
            ElseIf connectionString.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase) Then
                connection = New System.Data.Odbc.OdbcConnection(connectionString)
            ElseIf provider.Server.ServerType = DbServerType.SqlServer Then
                connection = New System.Data.SqlClient.SqlConnection(connectionString)
            Else
                connection = Nothing
            End If

            If connection IsNot Nothing Then
                DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
                DbLastExecuteStatus.LastMessage = "OK"
                ' Moving ownership to result and clearing connection keeps the Finally block from
                ' disposing the object being returned.
                result = connection
                connection = Nothing
            End If
        Catch ex1 As DbException
            DbLastExecuteStatus.LastMessage = ex1.Message
        Catch ex2 As ArgumentException
            DbLastExecuteStatus.LastMessage = ex2.Message
        Catch ex3 As System.IO.IOException
            DbLastExecuteStatus.LastMessage = ex3.Message
        Finally
            If connection IsNot Nothing Then
                connection.Dispose()
            End If
        End Try

        Return result
    End Function
#End Region

#Region " ConnectionString "
    ''' <summary>
    ''' Expands environment variables, then appends a timeout and provider defaults only when the
    ''' user has not set them. Example: SqlServerNet, "Data Source=x", timeout 15 → "Data
    ''' Source=x;Connection Timeout=15". A timeout of -1 adds nothing.
    ''' </summary>
    Friend Shared Function PrepareConnectionString(provider As DbProvider, connectionString As String, connectionTimeout As Integer) As String
        ' espande le variabili d'ambiente contenute nella connectionString
        connectionString = ExpandConnectionString(connectionString)

        ' aggiunge "Connection Timeout" nella ConnectionString
        If connectionTimeout > -1 AndAlso _
           connectionString.IndexOf("Connection Timeout=", StringComparison.OrdinalIgnoreCase) < 0 AndAlso _
           connectionString.IndexOf("Connect Timeout=", StringComparison.OrdinalIgnoreCase) < 0 Then
            Select Case provider.ProviderType
                Case DbProviderType.SqlServerNet
                    connectionString = String.Format(System.Globalization.CultureInfo.InvariantCulture, _
                            "{0};Connection Timeout={1}", connectionString, connectionTimeout)
                ' These OleDb providers take the keyword "Connect Timeout" rather than "Connection
                ' Timeout".
                Case DbProviderType.SqlServerOleDb, DbProviderType.SqlServerOleDb10, DbProviderType.SqlServerOleDb11, DbProviderType.DB2OleDbMS
                    connectionString = String.Format(System.Globalization.CultureInfo.InvariantCulture, _
                            "{0};Connect Timeout={1}", connectionString, connectionTimeout)
                Case DbProviderType.OracleOleDb, DbProviderType.OracleOleDbMS
                    connectionString = String.Format(System.Globalization.CultureInfo.InvariantCulture, _
                            "{0};Connection Timeout={1}", connectionString, connectionTimeout)
            End Select
        End If

        Select Case provider.ProviderType
            Case DbProviderType.MySqlNet
                ' aggiunge "CharacterSet=utf8" nella ConnectionString
                ' questa opzione può essere modificata dall'utente modificando direttamente la ConnectionString
                If connectionString.IndexOf("CharacterSet=", StringComparison.OrdinalIgnoreCase) < 0 Then
                    connectionString &= ";CharacterSet=utf8"
                End If
            Case DbProviderType.NuoDbNet
                ' aggiunge "TimeZone=America/New_York" nella ConnectionString
                ' questa opzione può essere modificata dall'utente modificando direttamente la ConnectionString
                If connectionString.IndexOf("TimeZone=", StringComparison.OrdinalIgnoreCase) < 0 Then
                    connectionString &= ";TimeZone=America/New_York"
                End If

            Case DbProviderType.SqlServerCeNet
                ' Appended only when missing, so a size the user wrote in the string always wins.
                If connectionString.IndexOf("Max Database Size=", StringComparison.OrdinalIgnoreCase) < 0 Then
                    connectionString &= ";Max Database Size=4091"
                End If

        End Select

        Return connectionString
    End Function


    ''' <summary>
    ''' Replaces each %NAME% with the value of that environment variable, working left to right by
    ''' recursion. Example: with X unset and Y=1, "%X%Y%" keeps "%X", then expands "%Y%" to "1",
    ''' giving "%X1". A lone "%" is left as it is.
    ''' </summary>
    Friend Shared Function ExpandConnectionString(connectionString As String) As String
        If [String].IsNullOrEmpty(connectionString) Then
            Return connectionString
        End If

        ' cerca una variabile d'ambiente "%...%"
        Dim p1 As Integer = connectionString.IndexOf("%"c)
        If p1 < 0 Then
            Return connectionString
        End If
        Dim p2 As Integer = connectionString.IndexOf("%"c, p1 + 1)
        If p2 < 0 Then
            Return connectionString
        End If

        ' The text strictly between the two percent signs becomes the variable name.
        Dim varName As String = connectionString.Substring(p1 + 1, p2 - p1 - 1)
        Dim varValue As String = Environment.GetEnvironmentVariable(varName)

        ' The rest of the string is expanded in turn; after an unset variable the search goes on
        ' from its closing "%".
        If [String].IsNullOrEmpty(varValue) Then
            Return connectionString.Substring(0, p2) & ExpandConnectionString(connectionString.Substring(p2))
        End If

        Return connectionString.Substring(0, p1) & varValue & ExpandConnectionString(connectionString.Substring(p2 + 1))
    End Function
#End Region

#Region " CorrectConnectionEncrypt/Certificate "
    ''' <summary>
    ''' Removes every occurrence of the first listed encryption option that is found. The match is
    ''' case-sensitive and must follow a ';', so an option at the very start of the string is not
    ''' found, and the result is False.
    ''' </summary>
    Private Shared Function CorrectConnectionEncrypt(connection As DbConnection) As Boolean
        Dim findText As String
        For Each findText In New String() {";Encrypt=True", ";Encrypt=Yes", ";SSCE:Encrypt Database=True", ";Encrypt Database=True"}
            If connection.ConnectionString.IndexOf(findText, StringComparison.Ordinal) > 0 Then
                connection.ConnectionString = connection.ConnectionString.Replace(findText, "")
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same rule as CorrectConnectionEncrypt, applied to the single TrustServerCertificate option.
    ''' A True result tells OpenConnection to retry the open.
    ''' </summary>
    Private Shared Function CorrectConnectionCertificate(connection As DbConnection) As Boolean
        Dim findText As String
        For Each findText In New String() {";TrustServerCertificate=True"}
            If connection.ConnectionString.IndexOf(findText, StringComparison.Ordinal) > 0 Then
                connection.ConnectionString = connection.ConnectionString.Replace(findText, "")
                Return True
            End If
        Next
        Return False
    End Function
#End Region

End Class
