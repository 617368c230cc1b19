' Runs command-line SQL work: it resolves a connection name or string to a provider, then either
' splits a script into marked commands and writes them out (PrepareCommand) or executes a query
' and writes its rows as text, CSV or HTML (ExecuteCommand). Both entry points call
' ParseConnectionString first, which looks up named connections in three configuration files and
' otherwise reads the provider from the string itself. Query arguments that name an existing file
' are replaced by that file's text. Failures are printed to the console and reported through
' Environment.ExitCode: 2 for an unknown output format and 4 for engine or execution failures.
Imports System.IO
Imports System.Globalization
Imports System.Diagnostics
Imports System.Configuration
Imports System.Text
Imports System.Xml

Public NotInheritable Class SqlExec

  ' ====================================================================================================
  ' StaticClass
  Private Sub New()
    ' static class
  End Sub

  ' ====================================================================================================
  Friend Shared Sub InfoMessageHandler(ByVal sender As Object, ByVal e As DbInfoMessageEventArgs)
    ' Passed to DbSqlConnect.DbExecute as the info-message callback, so each message raised during
    ' execution is echoed on its own console line.
    System.Console.WriteLine(e.Message)
  End Sub

  Friend Shared Function GetUserConfigurationFileName() As String
    ' This is the second of the three files FindConnectionString searches.
    Return ConfigurationHelper.GetUserConfigurationFileName("Galtario\gsqlcmd\")
  End Function

  ''' <summary>
  ''' Returns the first file's entry for the name, so a local file overrides the user file and the
  ''' user file overrides the application file. The ByRef outputs are left unchanged when the method
  ''' returns False.
  ''' </summary>
  Friend Shared Function FindConnectionString(ByVal name As String, ByRef providerName As String, ByRef connectionString As String) As Boolean
    ' Local configuration file in the CurrentDirectory has the fist priority to find the connection string
    ' any user defined connection will overwrite aby system connection
    Try
      Dim fileName As String
      ' Array order is the search priority; files that do not exist are skipped.
      Dim configFiles As String() = {ConfigurationHelper.GetLocalConfigurationFileName,
                                     GetUserConfigurationFileName,
                                     ConfigurationHelper.GetConfigurationFileName}
      For Each fileName In configFiles
        If File.Exists(fileName) Then
          Dim exeFileMap As New ExeConfigurationFileMap()
          exeFileMap.ExeConfigFilename = fileName
          Dim config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(exeFileMap, ConfigurationUserLevel.None)
          Dim connSection As ConnectionStringsSection = config.ConnectionStrings
          If connSection IsNot Nothing Then
            Dim connStrings As ConnectionStringSettingsCollection = connSection.ConnectionStrings
            ' The indexer yields Nothing for an unknown name, so the search falls through to the
            ' next file.
            Dim connString As ConnectionStringSettings = connStrings(name)
            If connString IsNot Nothing Then
              providerName = connString.ProviderName
              connectionString = connString.ConnectionString
              Return True
            End If
          End If
        End If
      Next
    Catch e As ConfigurationException
      ' The catch sits outside the loop, so a malformed file ends the whole search with False and
      ' any remaining files are not consulted.
      Console.WriteLine(e.Message)
    End Try
    Return False
  End Function

  ''' <summary>
  ''' connectionString is ByRef because it comes back replaced by the stored string or normalized.
  ''' Example: an existing "C:\d\a.sdf" becomes "System.Data.SqlServerCe.4.0;Data
  ''' Source=C:\d\a.sdf", its provider is resolved from that string, and if the provider reports
  ''' class type Net the leading token is cut off, leaving "Data Source=C:\d\a.sdf".
  ''' </summary>
  Friend Shared Sub ParseConnectionString(ByRef connectionString As String, ByRef provider As DbProvider)
    Dim providerName As String = Nothing

    ' The same variable serves as lookup name and output; the name is passed ByVal, so it is read
    ' before the ByRef assignment overwrites it.
    If FindConnectionString(connectionString, providerName, connectionString) Then
      provider = DbProviders.GetProvider(providerName, connectionString)
    Else
      ' Special case for SQL Server Compact  Edition if only a sdf file passed
      If connectionString.EndsWith(".sdf", StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(connectionString) Then
        ' Connection string without Data-Source keyword like "x:\aaa\bbb\file.sdf"
        ' is considered just as file name.
        connectionString = "System.Data.SqlServerCe.4.0;Data Source=" & connectionString
      End If

      ' Default try using the provider type from the connection string
      provider = DbProviders.GetProvider(connectionString)

      ' The exception is not caught here and propagates to the caller of PrepareCommand or
      ' ExecuteCommand.
      If provider.Server.ServerType = DbServerType.Unknown Then
        Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture,
                                                  "Unknown connection: {0}",
                                                  connectionString))
      End If

      If provider.ProviderClassType = DbProviderClassType.Net Then
        ' SQL Server Compact Edition requires Data source property while OleDb or Odbc may not
        Dim index As Integer = connectionString.IndexOf(";"c)
        ' Drops everything up to the first semicolon, which is the provider token; a string with
        ' no semicolon is left as it is.
        If index >= 0 Then connectionString = connectionString.Substring(index + 1)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Falls back in order: the given file, then Resources\table-template.htm next to the executable,
  ''' then the embedded default. An existing but empty file also falls through to the embedded
  ''' default.
  ''' </summary>
  Private Shared Function GetTemplate(ByVal templateFileName As String) As String
    If String.IsNullOrEmpty(templateFileName) OrElse
      Not File.Exists(templateFileName) Then
      templateFileName = HtmlTemplateFileName()
    End If

    Dim Template As String = Nothing
    If Not String.IsNullOrEmpty(templateFileName) Then
      Template = File.ReadAllText(templateFileName)
    End If

    If String.IsNullOrEmpty(Template) Then
      Template = My.Resources.table_template_default
    End If

    Return Template
  End Function

  Private Shared Function HtmlTemplateFileName() As String
    ' CodeBase is a URI, so it goes through Uri.LocalPath to get a file-system directory.
    Dim binDir As String = Path.GetDirectoryName(New Uri(Reflection.Assembly.GetExecutingAssembly.CodeBase).LocalPath)
    Dim fileName As String = binDir & "\" & "Resources\table-template.htm"
    If File.Exists(fileName) Then
      Return fileName
    End If

    Return Nothing
  End Function

  Friend Shared Sub ExecuteSqlCeEngineCommand(ByVal providerName As String, ByVal connectionString As String, ByVal command As String)
    Dim errorMessage As String = Nothing
    ' On failure the exit code is set to 4; any message the helper returns is printed even when
    ' the command succeeded.
    If Not DbSqlCeHelper.ExecuteEngineCommand(providerName, connectionString, command, errorMessage) Then
      Environment.ExitCode = 4
    End If
    If Not String.IsNullOrEmpty(errorMessage) Then Console.WriteLine(errorMessage)
  End Sub

  ' ====================================================================================================
  Friend Shared Sub CreateSqlCeDatabase(ByVal providerName As String, ByVal fileName As String)
    Dim errorMessage As String = Nothing
    Dim connectionString As String = "Data Source=" & fileName

    ' The file name is wrapped as a bare Data Source connection string for the helper.
    If Not DbSqlCeHelper.CreateDatabase(providerName, connectionString, errorMessage) Then
      Environment.ExitCode = 4
      Console.WriteLine(errorMessage)
    Else
      If providerName.StartsWith("System.Data.SqlServerCe.", StringComparison.OrdinalIgnoreCase) Then
        Console.WriteLine("SqlServerCe.{1} database {0} has been created.",
                          fileName, providerName.Substring("System.Data.SqlServerCe.".Length))
      Else
        Console.WriteLine("Database {0} has been created.", fileName)
      End If
    End If
  End Sub

  ' ====================================================================================================
  Friend Shared Sub PrepareCommand(ByVal connectionString As String,
                                   ByVal query As String,
                                   ByVal fileName As String,
                                   ByVal inputEncoding As Encoding,
                                   ByVal outputEncoding As Encoding,
                                   ByVal parseMode As Boolean,
                                   ByVal formatter As OutputFormatter)
    ' An empty query writes no output file at all and does not even resolve the connection.
    If String.IsNullOrEmpty(query) Then Exit Sub

    Dim provider As DbProvider = Nothing
    ParseConnectionString(connectionString, provider)

    ' Script could be either text of script or script file name
    Try
      ' The query is treated as a path only when it has no invalid path characters and the file
      ' exists; any exception leaves it as literal script text.
      If Not String.IsNullOrEmpty(query) AndAlso
         (query.IndexOfAny(Path.GetInvalidPathChars()) < 0) AndAlso
         File.Exists(query) Then
        query = CommandLine.ReadAllText(query, inputEncoding)
      End If
    Catch e As Exception
      ' do nothing
    End Try

    If formatter.CommandValues.Count > 0 Then
      ' Command values are expanded against the resolved server before parsing, so the parsers see
      ' the expanded text.
      query = DbQueryBuilderSqlCode.ExpandDbCodeQuery(provider.Server, query, formatter.CommandValues)
    End If

    ' Without parse mode the whole script is written out in one piece.
    If Not parseMode Then
      ' Save as a single command
      CommandLine.WriteAllText(fileName, query, outputEncoding)
      Exit Sub
    End If

    Dim commands As IList(Of DbExecuteCommand) = Nothing
    Dim i As Integer
    With provider.Server
      ' The Oracle parser takes no batch terminator or print command; every other server type gets
      ' the standard or PostgreSQL parser with the server's own settings.
      Select Case .ServerType
        Case DbServerType.Oracle
          commands = DbSqlScriptParser.ParseOracleScriptToCommands(query)
        Case DbServerType.PostgreSQL
          commands = DbSqlScriptParser.ParsePostgreSqlScriptToCommands(query, .ScriptBatchTerminator, .ScriptPrintCommand)
        Case Else
          commands = DbSqlScriptParser.ParseStandardScriptToCommands(query, .ScriptBatchTerminator, .ScriptPrintCommand)
      End Select
    End With

    If commands IsNot Nothing Then
      ' When the parser returns no commands, or Nothing, the output file is not written.
      If commands.Count = 0 Then
        ' Script has not been broken to commands, so we skip the file content
        ' by keeping it as it is
        Exit Sub
      End If
      Dim text As New StringBuilder()
      For i = 0 To commands.Count - 1
        ' Each command sits between marker comment lines, and internal commands get their own
        ' markers so they can be told apart in the output.
        If commands(i).IsInternal Then
          text.AppendLine("-- Internal Command Start")
          text.AppendLine(commands(i).CommandText)
          text.AppendLine("-- Internal Command End")
        Else
          text.AppendLine("-- Command Start")
          text.AppendLine(commands(i).CommandText)
          text.AppendLine("-- Command End")
        End If
      Next

      CommandLine.WriteAllText(fileName, text.ToString, outputEncoding)
    End If
  End Sub

  ' ====================================================================================================
  Friend Shared Sub ExecuteCommand(ByVal connectionString As String, ByVal query As String, ByVal fileName As String, ByVal inputEncoding As Encoding, ByVal outputEncoding As Encoding, ByVal formatter As OutputFormatter)
    Dim provider As DbProvider = Nothing
    ' May throw ArgumentException for an unrecognized connection before anything else happens.
    ParseConnectionString(connectionString, provider)

    ' provider doesn't support sqlce4 command except CreateDatabase
    ' commands which are not available as SQL commands
    If provider.Server.ServerType = DbServerType.SqlServerCE Then
      ' The whole query is compared case-insensitively against these engine operations. This runs
      ' before any query file is read, so a file whose content is "Compact" is executed as SQL.
      For Each command As String In {"CreateDatabase", "Compact", "Repair", "Shrink", "Upgrade"}
        If String.Equals(query, command, StringComparison.OrdinalIgnoreCase) Then
          ExecuteSqlCeEngineCommand(provider.ProviderName, connectionString, command)
          Exit Sub
        End If
      Next
    End If

    ' Query could be either text of query or the query file name
    Try
      If Not String.IsNullOrEmpty(query) AndAlso
         (query.IndexOfAny(Path.GetInvalidPathChars()) < 0) AndAlso
         File.Exists(query) Then
        query = CommandLine.ReadAllText(query, inputEncoding)
      End If
    Catch e As Exception
      ' do nothing
    End Try

    If formatter.CommandValues.Count > 0 Then
      query = DbQueryBuilderSqlCode.ExpandDbCodeQuery(provider.Server, query, formatter.CommandValues)
    End If

    ' An existing output file is deleted unless results are being appended or the file is also the
    ' template, so the later AppendAllText effectively creates a fresh file.
    If File.Exists(fileName) Then
      If formatter.Append Then
        ' do nothing
      ElseIf String.Equals(fileName, formatter.Template) Then
        ' do nothing so it will not overwrite template file
      Else
        File.Delete(fileName)
      End If
    End If

    Dim converter As IDataReaderConverter
    Select Case formatter.OutputFormat
      Case OutputFormatter.DataFormat.Auto, OutputFormatter.DataFormat.TXT
        converter = New DataReaderToTxtConverter
        With DirectCast(converter, DataReaderToTxtConverter)
          ' Headers are also skipped when appending to a non-empty file, so repeated runs add no
          ' second header row.
          .SkipHeaderOutput = formatter.SkipHeaders OrElse
                              (formatter.Append AndAlso File.Exists(fileName) AndAlso New FileInfo(fileName).Length > 0)
          .SkipRowNumber = Not formatter.AddRowNum
          .DateTimeFormat = formatter.DateTimeFormat
        End With

      Case OutputFormatter.DataFormat.CSV
        converter = New DataReaderToCsvConverter
        With DirectCast(converter, DataReaderToCsvConverter)
          .SkipHeaderOutput = formatter.SkipHeaders OrElse
                              (formatter.Append AndAlso File.Exists(fileName) AndAlso New FileInfo(fileName).Length > 0)
          .SkipRowNumber = Not formatter.AddRowNum
          .DateTimeFormat = formatter.DateTimeFormat
          .DateFormat = formatter.DateFormat
          .TimeFormat = formatter.TimeFormat
          .Separator = formatter.OutputSeparator
          .QuoteChar = formatter.QuoteChar
          .EscapeChar = formatter.EscapeChar
          formatter.ParseAddedData(formatter.Add, .AddHeader, .AddData)
        End With

      Case OutputFormatter.DataFormat.HTM
        converter = New DataReaderToXmlConverter
        With DirectCast(converter, DataReaderToXmlConverter)
          .DateTimeFormat = formatter.DateTimeFormat
          .SkipRowNumber = Not formatter.AddRowNum
        End With

      ' Exits with code 2 before any connection is opened.
      Case Else
        Console.WriteLine("Unknown output format")
        Environment.ExitCode = 2
        Exit Sub
    End Select

    ' The converter's ConvertDataReader is wrapped as a delegate and passed through readState to
    ' DbDataReaders.DbDataReaderByAction, which is how rows reach the converter.
    Dim read As New Action(Of IDataReader)(AddressOf converter.ConvertDataReader)
    Dim encrypt As Boolean = False
    Dim trustServerCertificate As Boolean = True
    Dim readState As Object

    ' A negative formatter value means unset; the app setting is used, and -1 if that is missing
    ' too. Example: formatter -1 with no ConnectionTimeout setting gives -1.
    DbSqlConnect.ConnectionTimeout = If(formatter.ConnectionTimeout >= 0, formatter.ConnectionTimeout, ConfigurationHelper.GetAppSettingsInteger("ConnectionTimeout", -1))
    DbSqlConnect.CommandTimeout = If(formatter.CommandTimeout >= 0, formatter.CommandTimeout, ConfigurationHelper.GetAppSettingsInteger("CommandTimeout", -1))
    ' These are shared settings on DbSqlConnect, so they stay in effect for any later execution in
    ' the same process.
    DbSqlConnect.UseTransaction = Not formatter.NoTransaction
    If formatter.TraceEnabled Then
      DbSqlConnect.TraceSQL.Enabled = True
      ' A console listener is added only when there are no listeners or just the default one, so
      ' trace output reaches the console without duplicating a configured listener.
      If Trace.Listeners.Count = 0 OrElse (Trace.Listeners.Count = 1 AndAlso TypeOf Trace.Listeners.Item(0) Is DefaultTraceListener) Then
        Trace.Listeners.Add(New ConsoleTraceListener())
      End If
    End If

    readState = read
    DbSqlConnect.DbExecute(Of Object)(provider, connectionString, query, AddressOf DbDataReaders.DbDataReaderByAction(Of Object), readState, Nothing, AddressOf InfoMessageHandler, encrypt, trustServerCertificate)

    ' On failure nothing is written to the output file and the exit code is set to 4.
    If DbLastExecuteStatus.LastStatus <> DbExecuteStatus.Ok Then
      Console.WriteLine("Execution error: {0}", DbLastExecuteStatus.LastMessage)
      Environment.ExitCode = 4
      Exit Sub
    End If

    Dim output As String = converter.Result

    Select Case formatter.OutputFormat
      Case OutputFormatter.DataFormat.Auto, OutputFormatter.DataFormat.TXT
        ' TXT output is wrapped into an HTML page only when a template file exists.
        If Not String.IsNullOrEmpty(formatter.Template) AndAlso
           File.Exists(formatter.Template) Then
          Dim Template As String
          Template = CommandLine.ReadAllText(formatter.Template, outputEncoding)
          ' In case of encoding replace the charset
          Template = DataReaderToXmlConverter.SetHtmlCharset(Template, outputEncoding.WebName)
          output = DataReaderToXmlConverter.MakeHtml(Template, formatter.Title, formatter.PlaceHolder, output)
        End If

      Case OutputFormatter.DataFormat.HTM
        Dim Template As String
        ' An existing output file here can only have survived the earlier delete because of Append
        ' or because it is the template. It is then read as the template and deleted, so the final
        ' append writes the finished page in its place.
        If Not String.IsNullOrEmpty(fileName) AndAlso File.Exists(fileName) Then
          Template = CommandLine.ReadAllText(fileName, outputEncoding)
          File.Delete(fileName)
        ElseIf formatter.NoTemplate Then   ' No template used
          ' With no template, MakeHtml receives Nothing in place of a template.
          Template = Nothing
        Else
          Template = GetTemplate(formatter.Template)
          ' In case of encoding replace the charset
          Template = DataReaderToXmlConverter.SetHtmlCharset(Template, outputEncoding.WebName)
        End If
        ' MakeHtml produces full html document
        output = DataReaderToXmlConverter.MakeHtml(Template, formatter.Title, formatter.PlaceHolder, output)
    End Select

    ' Appending also covers the non-append case, because the file was deleted earlier.
    CommandLine.AppendAllText(fileName, output, outputEncoding)
  End Sub
End Class
