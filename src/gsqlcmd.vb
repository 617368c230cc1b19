' Acts as the console entry point. Main parses the command line, lets CanContinue report errors or
' show help, and then sends each mode to SqlExec, CsvToInsert, CsvToFmt, the connection manager
' launcher or the connection lister. Exit codes follow a fixed scheme: 1 after help is shown, 2
' for parameter errors, 3 for any exception raised while a mode runs. GetVersion builds the text
' that both help screens print. Trace output is flushed on every exit path once Main's Try is
' entered.
Option Strict On
Imports System.Globalization
Imports gsqlcmd.My.Resources
Imports System.IO
Imports System.Configuration
Imports System.Reflection

Namespace Program
Friend Class gsqlcmd

    Friend Shared Sub ListConnections()
        Try
            ' Configuration files are read in a fixed order (local, user, application), so the
            ' printed list is grouped that way. A file that does not exist is skipped without a
            ' message.
            For Each section In {"LocalConfig", "UserConfig", "AppConfig"}
                Dim configFileName As String
                Select Case section
                    Case "LocalConfig"
                        configFileName = ConfigurationHelper.GetLocalConfigurationFileName
                    Case "UserConfig"
                        configFileName = SqlExec.GetUserConfigurationFileName()
                    Case "AppConfig"
                        configFileName = ConfigurationHelper.GetConfigurationFileName
                    Case Else
                        Continue For
                End Select
                If File.Exists(configFileName) = False Then Continue For
                Dim fileMap As New ExeConfigurationFileMap
                fileMap.ExeConfigFilename = configFileName
                ' The file is opened as a mapped exe configuration, so any path can be read, not
                ' only the running program's own config file.
                Dim configuration As System.Configuration.Configuration = _
                ConfigurationManager.OpenMappedExeConfiguration( _
                    fileMap, ConfigurationUserLevel.None)
                Dim connSection As ConnectionStringsSection = configuration.ConnectionStrings
                If connSection Is Nothing Then Continue For
                Dim connStrings As ConnectionStringSettingsCollection = connSection.ConnectionStrings
                For Each connString As ConnectionStringSettings In connStrings
                    ' Only entries that have a defining source file, or are present in the file
                    ' read, are printed. Entries with neither are passed over.
                    If String.IsNullOrEmpty(connString.ElementInformation.Source) AndAlso Not connString.ElementInformation.IsPresent Then
                    Else
                        ' The section name is left-aligned and padded to 15 characters, which
                        ' lines up the connection names in a second column.
                        Console.WriteLine("{0,-15} {1}", section, connString.Name)
                    End If
                Next
            Next
        Catch ex As ConfigurationException
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Friend Shared Sub StartConnectionManager(ByVal configFileName As String)
        Dim command As String = GetConnectionManagerFileName()
        ' The path is wrapped in double quotes so that a path containing spaces reaches the
        ' started process as one argument.
        Dim arguments As String = String.Format(CultureInfo.InvariantCulture, """{0}""", configFileName)
        CommandLine.StartProcess(command, arguments)
    End Sub

    Friend Shared Function GetConnectionManagerFileName() As String
        Dim path As String = Assembly.GetExecutingAssembly.Location
        ' The manager executable is looked for beside this assembly. A host named like
        ' gsqlcmd32.exe gets gConnectionManager32.exe, and any other name gets
        ' gConnectionManager.exe.
        Return IO.Path.Combine(IO.Path.GetDirectoryName(path), _
                        "gConnectionManager" & If(path.EndsWith("32.exe", StringComparison.OrdinalIgnoreCase), "32.exe", ".exe"))
    End Function

    Private Shared Function GetVersion() As String
        Dim asm As Version = Assembly.GetExecutingAssembly.GetName.Version
        ' Only major and minor are kept, formatted with the invariant culture, for example "2.0".
        Dim result As String = String.Format(CultureInfo.InvariantCulture, "{0}.{1}", asm.Major, asm.Minor)
        asm = Nothing
        If DbRegRegistry.IsCodeOK Then
            Dim codeObject As New PCode(DbRegRegistry.ProductCode)
            Select Case codeObject.Product
                Case 151
                    result += " Express Edition"
                Case 153
                    result += " Personal Edition"
                Case 152
                    result += " Enterprise Edition"
                Case Else
            End Select
        End If
        ' If no edition was appended, the short version string gets " Express Edition". For
        ' example, "2.0" has length 3 and becomes "2.0 Express Edition". A string that already
        ' carries an edition is at least 16 characters long, so it is never suffixed twice.
        If result.Length < 10 Then result += " Express Edition"
        Return result
    End Function

    Private Shared Sub ShowShortHelp()
        Console.WriteLine(HelpShort, GetVersion())
    End Sub

    Private Shared Sub ShowHelp()
        Console.WriteLine(Help, GetVersion())
    End Sub

    Private Shared Sub ShowChmHelp()
        ' The help file is searched for in the executable's directory, using the application
        ' culture to choose among localized copies.
        Dim chmFile As String = CommandLine.FindHelpFile(Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location), "gsqlcmd", ConfigurationHelper.GetAppCulture())
        If String.IsNullOrEmpty(chmFile) Then
            Console.WriteLine("gsqlcmd.chm not found")
        Else
            CommandLine.StartProcess(chmFile, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns False when Main must stop, with Environment.ExitCode already set. The checks run in
    ''' order: parameter count, then unknown options (any of these errors stops here with code 2),
    ''' then the bare-command short help, then full help, then an unknown mode.
    ''' </summary>
    Private Shared Function CanContinue(ByVal parameters As CommandLineParameters) As Boolean
        If parameters.Count < parameters.MinParameterCount Then
            Console.WriteLine(NotEnoughParameters)
            Environment.ExitCode = 2
        ElseIf parameters.MaxParameterCount > 0 Then
            ' Every parameter past the allowed maximum is reported. With MaxParameterCount 3 and
            ' Count 5, i takes 4 and 5, which reports parameters(3) and parameters(4).
            For i As Integer = parameters.MaxParameterCount + 1 To parameters.Count
                Console.WriteLine(ParameterIsNotAllowed, i, parameters(i - 1))
                Environment.ExitCode = 2
            Next
        End If
        For Each unknownOption As String In parameters.UnknownOptions
            ' A "?" option switches to help mode and ends the loop, so unknown options listed
            ' after it are not reported.
            If unknownOption = "?" Then
                If parameters.Mode = CommandLineParameters.Modes.Help Then
                    Exit For
                Else
                    parameters.Mode = CommandLineParameters.Modes.Help
                    Exit For
                End If
            Else
                Console.WriteLine(My.Resources.UnknownOption, unknownOption)
                Environment.ExitCode = 2
            End If
        Next
        ' This relies on ExitCode still being 0 on entry, so any error recorded above stops
        ' processing before help or mode checks.
        If Environment.ExitCode <> 0 Then Return False

        If parameters.Count = 1 Then
            ShowShortHelp()
            Environment.ExitCode = 1
            Return False
        End If

        If parameters.Mode = CommandLineParameters.Modes.Help Then
            ' In help mode the second parameter chooses the help form: "chm" in any case opens the
            ' compiled help file, and anything else prints the text help.
            If String.Equals(parameters(2), "chm", StringComparison.OrdinalIgnoreCase) Then
                ShowChmHelp()
            Else
                ShowHelp()
            End If
            Environment.ExitCode = 1
            Return False
        End If

        If parameters.Mode = CommandLineParameters.Modes.Unknown Then
            Console.WriteLine(UnknownMode, parameters(1))
            Environment.ExitCode = 2
            Return False
        End If

        Return True
    End Function

    Public Shared Sub Main()
        Try
            Dim cmdArguments As New CommandLineParameters(Environment.GetCommandLineArgs)

            ' CanContinue has already printed any message and set the exit code, so Main only
            ' needs to return.
            If CanContinue(cmdArguments) = False Then Exit Sub
            DbRegRegistry.ProductAndVersion = "gsqlcmd\2.0"

            With cmdArguments
                Select Case cmdArguments.Mode
                    Case CommandLineParameters.Modes.AppConfig
                        StartConnectionManager(ConfigurationHelper.GetConfigurationFileName())
                    Case CommandLineParameters.Modes.UserConfig
                        StartConnectionManager(SqlExec.GetUserConfigurationFileName())
                    Case CommandLineParameters.Modes.LocalConfig
                        StartConnectionManager(ConfigurationHelper.GetLocalConfigurationFileName())
                    Case CommandLineParameters.Modes.Connections
                        ListConnections()
                    Case CommandLineParameters.Modes.CreateSqlCe35
                        SqlExec.CreateSqlCeDatabase("System.Data.SqlServerCe.3.5", cmdArguments(2))
                    Case CommandLineParameters.Modes.CreateSqlCe40
                        SqlExec.CreateSqlCeDatabase("System.Data.SqlServerCe.4.0", cmdArguments(2))
                    ' Execute and ExecuteDefault share one path. Prepare and Parse differ only in
                    ' the Boolean passed to PrepareCommand.
                    Case CommandLineParameters.Modes.Execute, CommandLineParameters.Modes.ExecuteDefault
                        SqlExec.ExecuteCommand(.Connection, .SrcFileName, .OutFileName, .InputEncoding, .OutputEncoding, .Formatter)
                    Case CommandLineParameters.Modes.Prepare
                        SqlExec.PrepareCommand(.Connection, .SrcFileName, .OutFileName, .InputEncoding, .OutputEncoding, False, .Formatter)
                    Case CommandLineParameters.Modes.Parse
                        SqlExec.PrepareCommand(.Connection, .SrcFileName, .OutFileName, .InputEncoding, .OutputEncoding, True, .Formatter)
                    Case CommandLineParameters.Modes.Insert
                        ' The four CSV modes make the same call and differ only in the
                        ' CsvOperation value.
                        CsvToInsert.MakeInserts(.Connection, .SrcFileName, .OutFileName, .FmtFileName, .Table, CsvToInsert.CsvOperation.Insert, .InsertIdentity, .InsertNulls, .SingleLineSQL, .GroupSize, .InputSeparator, .InputEncoding, .OutputEncoding, .Formatter)
                    Case CommandLineParameters.Modes.Update
                        CsvToInsert.MakeInserts(.Connection, .SrcFileName, .OutFileName, .FmtFileName, .Table, CsvToInsert.CsvOperation.Update, .InsertIdentity, .InsertNulls, .SingleLineSQL, .GroupSize, .InputSeparator, .InputEncoding, .OutputEncoding, .Formatter)
                    Case CommandLineParameters.Modes.Delete
                        CsvToInsert.MakeInserts(.Connection, .SrcFileName, .OutFileName, .FmtFileName, .Table, CsvToInsert.CsvOperation.Delete, .InsertIdentity, .InsertNulls, .SingleLineSQL, .GroupSize, .InputSeparator, .InputEncoding, .OutputEncoding, .Formatter)
                    Case CommandLineParameters.Modes.Merge
                        CsvToInsert.MakeInserts(.Connection, .SrcFileName, .OutFileName, .FmtFileName, .Table, CsvToInsert.CsvOperation.Merge, .InsertIdentity, .InsertNulls, .SingleLineSQL, .GroupSize, .InputSeparator, .InputEncoding, .OutputEncoding, .Formatter)
                    Case CommandLineParameters.Modes.Create
                        CsvToInsert.MakeCreate(.SrcFileName, .OutFileName, .Fmt, .Table, .Server, .InputSeparator, .InputEncoding, .OutputEncoding)
                    Case CommandLineParameters.Modes.FmtPlus
                        ' All FmtPlus outputs take their names from the source file. For data.csv
                        ' they are data.fmt (unless a format file is given), data.ini,
                        ' data.create.sql and, when MsSql is set, data.select.bulk.sql and
                        ' data.select.ace.sql.
                        If String.IsNullOrEmpty(.FmtFileName) Then .FmtFileName = Path.ChangeExtension(.SrcFileName, ".fmt")
                        ' An existing format file is reused rather than regenerated, so manual
                        ' edits to it survive repeated runs. The later steps all read it.
                        If File.Exists(.FmtFileName) = False Then
                            CsvToFmt.MakeFmt(.SrcFileName, .FmtFileName, .InputSeparator, .InputEncoding, .OutputEncoding)
                        End If
                        CsvToFmt.MakeIni(.SrcFileName, Path.ChangeExtension(.SrcFileName, ".ini"), .FmtFileName, .InputSeparator, .InputEncoding, .OutputEncoding)
                        CsvToInsert.MakeCreate(.SrcFileName, Path.ChangeExtension(.SrcFileName, ".create.sql"), .FmtFileName, .Table, .Server, .InputSeparator, .InputEncoding, .OutputEncoding)
                        If .MsSql Then
                            CsvToFmt.MakeBulk(.SrcFileName, Path.ChangeExtension(.SrcFileName, ".select.bulk.sql"), .FmtFileName, Nothing, .InsertIdentity, .InputSeparator, .InputEncoding, .OutputEncoding)
                            CsvToFmt.MakeAce(.SrcFileName, Path.ChangeExtension(.SrcFileName, ".select.ace.sql"), .FmtFileName, Nothing, .InsertIdentity, .InputSeparator, .InputEncoding, .OutputEncoding)
                            ' The insert scripts need a target table, so they are written only
                            ' when Table is set. Their names follow the same pattern, such as
                            ' data.insert.bulk.sql.
                            If String.IsNullOrEmpty(.Table) = False Then
                                CsvToFmt.MakeBulk(.SrcFileName, Path.ChangeExtension(.SrcFileName, ".insert.bulk.sql"), .FmtFileName, .Table, .InsertIdentity, .InputSeparator, .InputEncoding, .OutputEncoding)
                                CsvToFmt.MakeAce(.SrcFileName, Path.ChangeExtension(.SrcFileName, ".insert.ace.sql"), .FmtFileName, .Table, .InsertIdentity, .InputSeparator, .InputEncoding, .OutputEncoding)
                            End If
                        End If
                    Case CommandLineParameters.Modes.Fmt
                        CsvToFmt.MakeFmt(.SrcFileName, .OutFileName, .InputSeparator, .InputEncoding, .OutputEncoding)
                    Case CommandLineParameters.Modes.Ini
                        CsvToFmt.MakeIni(.SrcFileName, .OutFileName, .FmtFileName, .InputSeparator, .InputEncoding, .OutputEncoding)
                    Case CommandLineParameters.Modes.Bulk
                        CsvToFmt.MakeBulk(.SrcFileName, .OutFileName, .FmtFileName, .Table, .InsertIdentity, .InputSeparator, .InputEncoding, .OutputEncoding)
                    Case CommandLineParameters.Modes.Ace
                        CsvToFmt.MakeAce(.SrcFileName, .OutFileName, .FmtFileName, .Table, .InsertIdentity, .InputSeparator, .InputEncoding, .OutputEncoding)
                    Case CommandLineParameters.Modes.Stamp
                        Dim dateFormat As String = cmdArguments(2)
                        ' Without a format argument the current local time is printed as year,
                        ' month, day, a dash, then hours, minutes and seconds, with the invariant
                        ' culture.
                        If String.IsNullOrEmpty(dateFormat) Then dateFormat = "yyyyMMdd-HHmmss"
                        Console.WriteLine(Now.ToString(dateFormat, CultureInfo.InvariantCulture))
                End Select
            End With
        Catch ex As Exception
            Environment.ExitCode = 3
            ' The message of an ArgumentNullException also carries the parameter name, so when it
            ' contains the table-required text only that resource text is printed.
            If TypeOf ex Is ArgumentNullException AndAlso ex.Message.Contains(TableRequired) Then
                Console.WriteLine(TableRequired)
            Else
                Console.WriteLine(ex.Message)
            End If
        Finally
            Trace.Flush()
            ' With a debugger attached, the process waits for a line of input before it ends.
            If Debugger.IsAttached Then Console.ReadLine()
        End Try
    End Sub

End Class
End Namespace
