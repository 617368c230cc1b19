' Runs SQL scripts and parameterized batch commands against a database through a DbProvider,
' recording the outcome in the shared DbLastExecuteStatus instead of returning errors. The public
' entry points and TestConnection all go through DbExecute. DbExecute gets a connection from
' DbConnectionManager and splits the script with PrepareCommands. It then runs ExecuteCommands
' followed by ExecuteBatchCommands on one reused DbCommand, optionally inside a single
' ReadCommitted transaction. Reader results go to a caller-supplied processor with a ByRef
' context; PostgreSQL refcursor results are detected and fetched again, and Oracle BEGIN blocks
' get an output parameter. The settings, the trace stopwatch and the last connection string are
' Shared, so every caller in the process sees the same values.
Imports System.Data.Common
Imports System.Globalization
Imports System.Reflection

Public NotInheritable Class DbSqlConnect

    ''' <summary>
    ''' Enabled from the application's diagnostics configuration under the name "TraceSQL"; when on,
    ''' command texts, per-command timings and batch progress are written to Trace.
    ''' </summary>
    Friend Shared Property TraceSQL As New BooleanSwitch("TraceSQL", "Trace SQL commands")
    ''' <summary>
    ''' One stopwatch shared by connection opening, script execution and batch execution; each phase
    ''' restarts it, so a reading covers only the current phase.
    ''' </summary>
    Private Shared TraceStopWatch As New Stopwatch ' for timing-SQL functionality

    ''' <summary>
    ''' Setting the path also copies it to DbSqlException so both hold the same value; reading
    ''' returns only the local copy.
    ''' </summary>
    Shared Property ExecutablePath As String
        Get
            Return _ExecutablePath
        End Get
        Set(value As String)
            _ExecutablePath = value
            DbSqlException.ExecutablePath = value
        End Set
    End Property
    Private Shared _ExecutablePath As String

    ''' <summary>
    ''' Forwards to DbConnectionManager with no local storage.
    ''' </summary>
    Friend Shared Property KeepConnectionOpened As Boolean
        Get
            Return DbConnectionManager.KeepConnectionOpened
        End Get
        Set
            DbConnectionManager.KeepConnectionOpened = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed as is to CreateDbConnection on every call; TestConnection swaps a test value in for
    ''' the duration of its call.
    ''' </summary>
    Shared Property ConnectionTimeout As Integer = -1
    ''' <summary>
    ''' While this is -1, or the server reports no command-timeout support, the command keeps its
    ''' existing timeout.
    ''' </summary>
    Shared Property CommandTimeout As Integer = -1
    ''' <summary>
    ''' When True, DbExecute wraps all work in one transaction and ExecuteCommands rethrows command
    ''' errors; when False, errors are reported and the script continues.
    ''' </summary>
    Shared Property UseTransaction As Boolean = True

    ''' <summary>
    ''' Set by every DbExecute call that gets past the empty-input checks, not only by
    ''' TestConnection, and read by TestConnection to skip repeat tests.
    ''' </summary>
    Private Shared _LastConnectionString As String

    ''' <summary>
    ''' Private so the class is used only through its Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Hands each reader to processor with context passed ByRef, so a processor that replaces the
    ''' context object is seen by the caller. Returns True only when the stored status ends as Ok;
    ''' an empty query also counts as Ok.
    ''' </summary>
    Public Shared Function DbExecuteReader(Of T)(provider As DbProvider, connectionString As String, query As String,
        processor As DbDataReaderProcessor(Of T), ByRef context As T) As Boolean

        ' These locals are passed ByRef into DbExecute; anything written back to them is dropped
        ' when this method returns.
        Dim encrypt As Boolean = False
        Dim trustServerCertificate As Boolean = True
        DbExecute(Of T)(provider, connectionString, query, processor, context, Nothing, Nothing, encrypt, trustServerCertificate)
        Return DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
    End Function

    ''' <summary>
    ''' With no info-message handler, DbExecute requests the connection with keepConnection True.
    ''' </summary>
    Public Shared Function DbExecuteNonQuery(provider As DbProvider, connectionString As String, query As String) As Boolean
        Return DbExecuteNonQuery(provider, connectionString, query, Nothing)
    End Function

    ''' <summary>
    ''' With a handler, internal command text and, when UseTransaction is off, error messages are
    ''' routed to it through the wrapper DbInfoMessageHandler creates.
    ''' </summary>
    Public Shared Function DbExecuteNonQuery(provider As DbProvider, connectionString As String, query As String, infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
        Dim context As Object

        Dim encrypt As Boolean = False
        Dim trustServerCertificate As Boolean = True
        context = Nothing
        DbExecute(Of Object)(provider, connectionString, query, Nothing, context, Nothing, infoMessageHandler, encrypt, trustServerCertificate)
        Return DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
    End Function

    ''' <summary>
    ''' Runs only the batch commands; the statements parsed from the first batch command's server
    ''' QueryPreamble run first, in the same transaction.
    ''' </summary>
    Public Shared Function DbExecuteBatchCommands(provider As DbProvider, connectionString As String, batchCommands As IList(Of DbBatchCommand)) As Boolean
        Dim context As Object

        Dim encrypt As Boolean = False
        Dim trustServerCertificate As Boolean = True
        context = Nothing
        DbExecute(Of Object)(provider, connectionString, Nothing, Nothing, context, batchCommands, Nothing, encrypt, trustServerCertificate)
        Return DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
    End Function

    ''' <summary>
    ''' Returns the stored status without connecting when the string equals the last one used by any
    ''' DbExecute call and force is False; a test right after a successful query on the same string
    ''' reports Ok at once. Otherwise it runs query with testConnectionTimeout in the shared
    ''' ConnectionTimeout, unless that argument is -1.
    ''' </summary>
    Friend Shared Function TestConnection(provider As DbProvider, dbConnectionString As String, ByRef encrypt As Boolean, ByRef trustServerCertificate As Boolean, force As Boolean, testConnectionTimeout As Integer, query As String) As DbExecuteStatus
        If dbConnectionString = _LastConnectionString And Not force Then
            Return DbLastExecuteStatus.LastStatus
        End If

        Dim wasConnectionTimeout = ConnectionTimeout
        If testConnectionTimeout <> -1 Then
            ConnectionTimeout = testConnectionTimeout
        End If
        Dim context As Object = Nothing
        Try
            DbExecute(Of Object)(provider, dbConnectionString, query, Nothing, context, Nothing, Nothing, encrypt, trustServerCertificate)
        Finally
            ' Restored in Finally so a thrown exception cannot leave the test timeout in the
            ' shared setting.
            ConnectionTimeout = wasConnectionTimeout
        End Try
        Return DbLastExecuteStatus.LastStatus
    End Function

    ''' <summary>
    ''' Validates input, resets status to Ok, then connects, prepares and runs. Every error is
    ''' caught at the outer level and turned into a stored status, and it is rethrown only when that
    ''' status is UnhandledException.
    ''' </summary>
    Friend Shared Sub DbExecute(Of T)(provider As DbProvider, dbConnectionString As String, query As String,
        processor As DbDataReaderProcessor(Of T), ByRef context As T, batchCommands As IList(Of DbBatchCommand),
        infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs), ByRef encrypt As Boolean, ByRef trustServerCertificate As Boolean)

        ' Returns before _LastConnectionString is updated, so TestConnection's cache is not
        ' touched.
        If String.IsNullOrEmpty(dbConnectionString) Then
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.EmptyConnectionString
            DbLastExecuteStatus.LastMessage = "Empty Connection String"
            Exit Sub
        End If
        ' An empty query counts as success only when there are also no batch commands; the stored
        ' message is then "Empty Query".
        If String.IsNullOrEmpty(query) Then
            If batchCommands Is Nothing OrElse batchCommands.Count = 0 Then
                DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
                DbLastExecuteStatus.LastMessage = "Empty Query"
                Exit Sub
            End If
        End If

        ' Reset here so a status left by an earlier call does not carry into this one; later steps
        ' overwrite it when they report an error.
        DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
        DbLastExecuteStatus.LastMessage = "OK"
        _LastConnectionString = dbConnectionString

        Try

            ' get Connection from pool or create a new one
            Dim connection As DbConnection = Nothing
            Try
                ' A connection that gets an info-message handler attached is requested with
                ' keepConnection False.
                Dim keepConnection = infoMessageHandler Is Nothing
                connection = DbConnectionManager.CreateDbConnection(provider, dbConnectionString, ConnectionTimeout, keepConnection)
                If connection Is Nothing Then
                    Exit Sub
                End If
                Dim myInfoMessageHandler As DbInfoMessageHandler = Nothing
                If infoMessageHandler IsNot Nothing Then
                    ' The returned wrapper is passed on to ExecuteCommands, which sends internal
                    ' command text and, without UseTransaction, error messages through it.
                    myInfoMessageHandler = DbInfoMessageHandler.AddInfoMessageHandler(connection, infoMessageHandler)
                End If
                Dim command As DbCommand = connection.CreateCommand
                Try

                    command.Connection = connection
                    command.CommandType = CommandType.Text
                    If CommandTimeout <> -1 AndAlso provider.Server.IsCommandTimeoutSupported Then
                        command.CommandTimeout = CommandTimeout
                    End If

                    ' parse batchscript & batchCommands to commands
                    Dim commands = PrepareCommands(provider, query, batchCommands)
                    ' Exit Sub inside these Try blocks still disposes the command and closes the
                    ' connection. Batch rows run even when the server has no preamble to parse.
                    If (commands Is Nothing OrElse commands.Count = 0) AndAlso (batchCommands Is Nothing OrElse batchCommands.Count = 0) Then Exit Sub

                    ' A single command ending in COMMIT runs without the wrapping transaction. The
                    ' shared UseTransaction is left as it is, so later calls keep their setting.
                    Dim wrapInTransaction = UseTransaction
                    ' EndsWith sees only the exact tail, so text ending "COMMIT;" or with a
                    ' trailing newline keeps the transaction. ExecuteCommands still reads
                    ' UseTransaction, not this local, so errors in such a script are still
                    ' rethrown.
                    If UseTransaction AndAlso commands IsNot Nothing AndAlso commands.Count = 1 AndAlso commands(0).CommandText.EndsWith("COMMIT", StringComparison.OrdinalIgnoreCase) Then
                        wrapInTransaction = False
                    End If

                    If TraceSQL.Enabled Then TraceStopWatch.Restart()
                    Try
                        ' The ByRef encrypt and trustServerCertificate flags pass from the caller
                        ' into OpenConnection. A False return leaves without running anything,
                        ' with whatever status is stored at that point.
                        If Not DbConnectionManager.OpenConnection(provider, connection, encrypt, trustServerCertificate) Then Exit Sub

                    Finally
                        If TraceSQL.Enabled Then
                            TraceStopWatch.Stop()
                            Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "Opening connection: {0} ms", TraceStopWatch.ElapsedMilliseconds))
                        End If
                    End Try

                    ' execute all commands
                    Dim transaction As DbTransaction = Nothing
                    Try
                        If wrapInTransaction Then
                            ' One transaction covers the parsed commands and all batch rows
                            ' together, so a failure in any row also rolls back the script
                            ' commands.
                            transaction = connection.BeginTransaction(IsolationLevel.[ReadCommitted])
                            command.Transaction = transaction
                        End If
                        ' Script commands always run before batch rows, so a preamble can set
                        ' session state for the rows.
                        If Not commands Is Nothing Then
                            ExecuteCommands(Of T)(provider, command, commands, processor, context, myInfoMessageHandler)
                        End If
                        If Not batchCommands Is Nothing Then
                            ExecuteBatchCommands(provider, command, batchCommands)
                        End If
                        If transaction IsNot Nothing Then transaction.Commit()

                    Catch ex As Exception
                        ' Rolled back before rethrowing; the outer handler then records the error
                        ' status.
                        If transaction IsNot Nothing Then transaction.Rollback()
                        Throw
                    Finally
                        If transaction IsNot Nothing Then transaction.Dispose()
                    End Try
                Catch ex As Exception
                    Throw
                Finally
                    If command IsNot Nothing Then
                        command.Dispose()
                    End If
                End Try
            Finally
                ' return connection to pool
                DbConnectionManager.CloseConnection(connection)
            End Try

        Catch ex As Exception
            ' An exception already marked UnhandledException is not processed again; otherwise
            ' ProcessException decides the stored status.
            If DbLastExecuteStatus.LastStatus <> DbExecuteStatus.UnhandledException Then
                DbSqlException.ProcessException(ex, provider, False)
            End If
            ' Only this status reaches the caller as an exception; any other error is reported
            ' through DbLastExecuteStatus, and the public wrappers return False.
            If DbLastExecuteStatus.LastStatus = DbExecuteStatus.UnhandledException Then
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A non-empty query wins: it is parsed in the server's dialect, and the batch preamble is not
    ''' parsed, though the batch rows still run. With no query, the QueryPreamble of the first batch
    ''' command's Server is parsed instead, and PostgreSQL uses the standard parser on that path.
    ''' Returns Nothing when neither case applies.
    ''' </summary>
    Private Shared Function PrepareCommands(provider As DbProvider, query As String, batchCommands As IList(Of DbBatchCommand)) As IList(Of DbExecuteCommand)
        Dim commands As IList(Of DbExecuteCommand) = Nothing
        If Not String.IsNullOrEmpty(query) Then
            Dim server = provider.Server
            Select Case server.ServerType
                Case DbServerType.Oracle
                    commands = DbSqlScriptParser.ParseOracleScriptToCommands(query)
                Case DbServerType.PostgreSQL
                    commands = DbSqlScriptParser.ParsePostgreSqlScriptToCommands(query, server.ScriptBatchTerminator, server.ScriptPrintCommand)
                Case Else
                    commands = DbSqlScriptParser.ParseStandardScriptToCommands(query, server.ScriptBatchTerminator, server.ScriptPrintCommand)
            End Select
            server = Nothing
        ElseIf batchCommands IsNot Nothing AndAlso batchCommands.Count > 0 Then
            Dim server = provider.Server
            Select Case server.ServerType
                Case DbServerType.Oracle
                    commands = DbSqlScriptParser.ParseOracleScriptToCommands(batchCommands(0).Server.QueryPreamble)
                Case Else
                    commands = DbSqlScriptParser.ParseStandardScriptToCommands(batchCommands(0).Server.QueryPreamble, server.ScriptBatchTerminator, server.ScriptPrintCommand)
            End Select
            server = Nothing
        End If
        Return commands
    End Function

    ''' <summary>
    ''' Each batch command prepares the shared DbCommand, then runs one ExecuteNonQuery per row
    ''' after SetValues fills row i.
    ''' </summary>
    Private Shared Sub ExecuteBatchCommands(provider As DbProvider, command As DbCommand, batchCommands As IList(Of DbBatchCommand))

        ' execute batch commands
        If batchCommands IsNot Nothing Then
            If batchCommands.Count = 0 Then
                Exit Sub
            End If

            Dim i As Integer
            For Each batchCommand In batchCommands
                batchCommand.PrepareCommand(command)
                If TraceSQL.Enabled Then
                    ' Restarted for each batch command, so the total logged in Finally covers only
                    ' that command's rows.
                    TraceStopWatch.Restart()
                    Trace.WriteLine(batchCommand.CommandTextFormat)
                    Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "Records: {0}", batchCommand.RowCount))
                End If
                Try
                    For i = 0 To batchCommand.RowCount - 1
                        batchCommand.SetValues(command, i)
                        command.ExecuteNonQuery()
                        If TraceSQL.Enabled Then
                            ' Progress is logged after the row at index 1000, 2000 and so on; with
                            ' RowCount 2500 there are two lines, at 1000 and 2000, and i > 0 skips
                            ' row 0.
                            If i > 0 AndAlso (i Mod 1000 = 0) Then
                                Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "Records: {0,-5} Elapsed time: {1} ms", i,
                                    TraceStopWatch.ElapsedMilliseconds))
                            End If
                        End If
                    Next
                Finally
                    If TraceSQL.Enabled Then
                        TraceStopWatch.Stop()
                        Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "Total execution time: {0} ms", TraceStopWatch.ElapsedMilliseconds))
                    End If
                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs each parsed command in order on the same DbCommand object. Internal commands never
    ''' reach the server; their text goes to the info handler, or is dropped when there is none.
    ''' </summary>
    Private Shared Sub ExecuteCommands(Of T)(provider As DbProvider, command As DbCommand, commands As IList(Of DbExecuteCommand),
        processor As DbDataReaderProcessor(Of T), ByRef context As T, myInfoMessageHandler As DbInfoMessageHandler)

        ' execute all commands
        If commands IsNot Nothing Then
            If commands.Count = 0 Then
                Exit Sub
            End If

            ' Elapsed time at the end of the previous command, so each trace line shows that
            ' command's own cost: readings of 120 then 150 ms are logged as 120 ms and 30 ms.
            Dim ms As Long = 0

            ' execute scripts
            If TraceSQL.Enabled Then TraceStopWatch.Restart()
            Dim i As Integer
            Try
                For i = 0 To commands.Count - 1
                    If commands(i).IsInternal Then
                        If myInfoMessageHandler IsNot Nothing Then
                            myInfoMessageHandler.InternalInfoMessageHandler(commands(i).CommandText)
                        End If
                    Else
                        command.CommandText = commands(i).CommandText
                        ' Oracle needs its parameters rebuilt for each command text; other servers
                        ' run the text as it is.
                        Select Case provider.Server.ServerType
                            Case DbServerType.Oracle
                                PrepareOracleCommand(command)
                            Case Else
                        End Select
                        If TraceSQL.Enabled Then
                            Trace.WriteLine(commands(i).CommandText)
                        End If
                        ' Stays -1 for reader commands, which the trace line treats as having no
                        ' row count.
                        Dim result As Object = -1
                        Try
                            If commands(i).IsNonQuery Then
                                result = command.ExecuteNonQuery
                            Else
                                Dim newCommandText As String
                                ' With no processor the reader is opened and closed at once, so
                                ' the statement runs and its rows are discarded.
                                If processor Is Nothing Then
                                    Using reader = command.ExecuteReader
                                    End Using
                                Else
                                    newCommandText = Nothing
                                    Using reader = command.ExecuteReader
                                        ' IsReadRefcursor may consume the reader's rows, so when
                                        ' it returns True the processor is skipped here and gets
                                        ' the reader of the rerun below instead.
                                        If Not IsReadRefcursor(reader, newCommandText) Then
                                            processor.Invoke(reader, context)
                                        End If
                                    End Using
                                    ' Either the FETCH built from the cursor name or the original
                                    ' text, run again.
                                    If newCommandText IsNot Nothing Then
                                        command.CommandText = newCommandText
                                        Using reader = command.ExecuteReader
                                            processor.Invoke(reader, context)
                                        End Using
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' With UseTransaction on any failure aborts the script, except in a
                            ' command made only of comments. Without a transaction the error text
                            ' goes to the info handler, or with none to the stored status, and
                            ' the next command still runs.
                            If UseTransaction Then
                                If Not IsCommentOnlyCommand(commands(i).CommandText) Then
                                    Throw
                                End If
                            Else
                                If myInfoMessageHandler IsNot Nothing Then
                                    myInfoMessageHandler.InternalInfoMessageHandler(ex.Message)
                                Else
                                    DbSqlException.ProcessException(ex, provider, False)
                                End If
                            End If
                        End Try

                        ' TraceSQL statistic
                        If TraceSQL.Enabled Then
                            ' The suffix is added only for a non-string result other than -1, that
                            ' is, a row count from ExecuteNonQuery.
                            Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0} ms{1}", TraceStopWatch.ElapsedMilliseconds - ms,
                                If(result IsNot Nothing AndAlso TypeOf (result) IsNot String AndAlso result.ToString <> "-1", " - " & result.ToString & " rows affected", "")))
                            ms = TraceStopWatch.ElapsedMilliseconds
                        End If
                    End If
                Next
            Finally
                If TraceSQL.Enabled Then
                    TraceStopWatch.Stop()
                    Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "Total execution time: {0} ms", TraceStopWatch.ElapsedMilliseconds))
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears parameters left by the previous command, because the DbCommand is reused across the
    ''' loop. Then, for text starting with BEGIN, it adds one output parameter named by
    ''' GetOracleOutParameter.
    ''' </summary>
    Friend Shared Sub PrepareOracleCommand(command As DbCommand)
        If command Is Nothing Then Exit Sub
        command.Parameters.Clear()
        If Not command.CommandText.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) Then Exit Sub
        Dim outParameterName = GetOracleOutParameter(command.CommandText)
        If String.IsNullOrEmpty(outParameterName) Then Exit Sub
        Dim parameter = command.CreateParameter
        parameter.ParameterName = outParameterName
        parameter.Direction = ParameterDirection.Output
        parameter.DbType = DbType.Object
        Try
            ' Set by late binding on the provider's parameter type; a provider whose parameter
            ' lacks this property throws, and the parameter keeps only the DbType setting.
            CallByName(parameter, "OracleDbType", CallType.Set, 121)
        Catch ex As Exception

        End Try
        command.Parameters.Add(parameter)
    End Sub

    ''' <summary>
    ''' Returns the text from the first colon up to the first ")", space or ";", colon included.
    ''' Example: "BEGIN proc(:rc); END;" gives ":rc". With no delimiter, the rest of the text is
    ''' returned. The colon of ":=" and a colon inside a string literal are skipped.
    ''' </summary>
    Private Shared Function GetOracleOutParameter(commandText As String) As String
        If String.IsNullOrEmpty(commandText) Then Return Nothing
        Dim index = commandText.IndexOf(":"c)
        ' A colon is skipped when it starts ":=" or follows an odd count of single quotes. For "x
        ' := 'a:b'; p(:rc)" the first colon starts ":=". The second has one quote before it, so
        ' Split gives 2 parts, an even count. The third has two quotes before it, so Split gives 3
        ' parts, and ":rc" is chosen.
        Do While index >= 0 AndAlso (commandText.IndexOf(":=", index, StringComparison.Ordinal) = index OrElse commandText.Substring(0, index).Split("'"c).Length Mod 2 = 0)
            index = commandText.IndexOf(":"c, index + 1)
        Loop
        If index < 0 Then Return Nothing
        Dim outParameterName = commandText.Substring(index)
        index = outParameterName.IndexOfAny({")"c, " "c, ";"c})
        ' A delimiter found is always past position 0, since that position holds the colon.
        If index > 0 Then outParameterName = outParameterName.Substring(0, index)
        Return outParameterName
    End Function

    ''' <summary>
    ''' Every non-empty line must start with "--" at its first character: "-- a" then CRLF then "--
    ''' b" gives True, "  -- a" gives False, and text with no lines gives True.
    ''' </summary>
    Private Shared Function IsCommentOnlyCommand(commandText As String) As Boolean
        Dim commandLines = commandText.Split({ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        For Each commandLine In commandLines
            If Not commandLine.StartsWith("--", StringComparison.Ordinal) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' True for a single-column, single-row result whose command text contains FETCH and the column
    ''' name, both past position 0. The command is read by reflection: for Npgsql by the reader's
    ''' type name, and for ODBC only when the connection string mentions PostgreSQL.
    ''' </summary>
    Friend Shared Function IsRefcursorNameSelect(reader As IDataReader, colCount As Integer, rowCount As Integer, firstColumnName As String) As Boolean
        If reader.FieldCount <> 1 OrElse rowCount <> 1 Then
            Return False
        End If
        ' The Npgsql reader's command is read through a non-public property. If it is absent,
        ' the reader is treated as no refcursor result.
        If reader.GetType.FullName = "Npgsql.NpgsqlDataReader" Then
            Dim commandInfo = reader.GetType.GetProperty("Command", BindingFlags.Instance Or BindingFlags.NonPublic)
            If commandInfo Is Nothing Then Return False
            Dim command = commandInfo.GetValue(reader, Nothing)
            If command Is Nothing Then Return False
            Dim commandText = CStr(CallByName(command, "CommandText", CallType.Get))
            If commandText IsNot Nothing AndAlso commandText.IndexOf("FETCH", StringComparison.OrdinalIgnoreCase) > 0 AndAlso commandText.IndexOf(firstColumnName, StringComparison.OrdinalIgnoreCase) > 0 Then
                Return True
            End If
        ElseIf TypeOf reader Is Odbc.OdbcDataReader Then
            Dim commandInfo = reader.GetType.GetProperty("Command", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.GetField)
            If commandInfo Is Nothing Then Return False
            Dim command As Odbc.OdbcCommand = CType(commandInfo.GetValue(reader, New Object() {}), Odbc.OdbcCommand)
            If command Is Nothing Then Return False
            If command.Connection.ConnectionString.IndexOf("PostgreSQL", StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            Dim commandText = command.CommandText
            If commandText IsNot Nothing AndAlso commandText.IndexOf("FETCH", StringComparison.OrdinalIgnoreCase) > 0 AndAlso commandText.IndexOf(firstColumnName, StringComparison.OrdinalIgnoreCase) > 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Gets the command text behind a single-column reader the same way as IsRefcursorNameSelect
    ''' and leaves the decision to the overload below; any other reader type or a missing command
    ''' gives False.
    ''' </summary>
    Friend Shared Function IsReadRefcursor(reader As IDataReader, ByRef newCommandText As String) As Boolean
        If reader.FieldCount <> 1 Then
            Return False
        End If
        If reader.GetType.FullName = "Npgsql.NpgsqlDataReader" Then
            Dim commandInfo = reader.GetType.GetProperty("Command", BindingFlags.Instance Or BindingFlags.NonPublic)
            If commandInfo Is Nothing Then Return False
            Dim command = commandInfo.GetValue(reader, Nothing)
            If command Is Nothing Then Return False
            Dim commandText = CStr(CallByName(command, "CommandText", CallType.Get))
            Return IsReadRefcursor(reader, commandText, newCommandText)
        ElseIf TypeOf reader Is Odbc.OdbcDataReader Then
            Dim commandInfo = reader.GetType.GetProperty("Command", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.GetField)
            If commandInfo Is Nothing Then Return False
            Dim command As Odbc.OdbcCommand = CType(commandInfo.GetValue(reader, New Object() {}), Odbc.OdbcCommand)
            If command Is Nothing Then Return False
            If command.Connection.ConnectionString.IndexOf("PostgreSQL", StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            Dim commandText = command.CommandText
            Return IsReadRefcursor(reader, commandText, newCommandText)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Text that already contains FETCH gives False, so a FETCH rerun is never treated as a cursor
    ''' again, and so does text that does not mention the column name. True means the caller must
    ''' run newCommandText, because the reader's rows have been read here.
    ''' </summary>
    Private Shared Function IsReadRefcursor(reader As IDataReader, commandText As String, ByRef newCommandText As String) As Boolean
        If commandText IsNot Nothing AndAlso commandText.IndexOf("FETCH", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return False
        End If
        If commandText Is Nothing OrElse commandText.IndexOf(reader.GetName(0), StringComparison.OrdinalIgnoreCase) < 0 Then
            Return False
        End If

        ' обычно refcursor возвращается единственным значением
        ' но в некоторых случаях ошибка возникает в момент чтения следующей строки отчета
        Dim s As Object = Nothing
        ' Reads at most two rows; stopping at the second is enough to tell a single value from a
        ' larger result.
        Dim rowCount = 0
        While reader.Read
            rowCount += 1
            If rowCount > 1 Then Exit While
            If Not reader.IsDBNull(0) Then
                s = reader(0)
            End If
        End While

        ' Zero rows, more than one row or a null value are not a cursor name, so the original text
        ' is returned for a plain rerun.
        If rowCount <> 1 OrElse s Is Nothing Then
            newCommandText = commandText
            Return True
        End If

        Dim object_name = CStr(s)
        ' A name must be wrapped in angle brackets, be 3 to 63 characters long and not have "?"
        ' second; anything else falls back to rerunning the original text.
        If Not object_name.StartsWith("<", StringComparison.Ordinal) OrElse
            Not object_name.EndsWith(">", StringComparison.Ordinal) OrElse
            object_name.Length < 3 OrElse object_name.Length > 63 OrElse object_name(1) = "?"c Then
            newCommandText = commandText
            Return True
        End If
        ' так как quote_ident уже отработал, остаётся только завести двойные кавычки
        newCommandText = "FETCH ALL FROM """ & object_name & """"
        Return True
    End Function

End Class
