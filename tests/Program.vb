Imports System.Reflection
Imports System.Text

''' <summary>
''' Runs the built gsqlcmd.exe under Mono, as a user does, in a folder of its own.
''' </summary>
Public Class RunResult
    Public Property ExitCode As Integer
    ''' <summary>
    ''' Standard output followed by all of standard error, appended rather than interleaved by time,
    ''' so tests search both streams in one string.
    ''' </summary>
    Public Property Output As String
End Class

Public Module Program

    Public ReadOnly Property ExePath As String
        Get
            ' First throws InvalidOperationException when the assembly has no metadata entry keyed
            ' ProgramPath, so every run fails at once without it.
            Dim value As String = GetType(Program).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().
                First(Function(a) a.Key = "ProgramPath").Value
            ' A relative value resolves against the test process's current directory, not against
            ' a test folder.
            Return Path.GetFullPath(value)
        End Get
    End Property

    ''' <summary>A new empty folder for one test.</summary>
    Public Function NewFolder() As String
        ' The N format gives 32 hex digits without hyphens, so each call makes a fresh folder
        ' under one shared temp parent. CreateDirectory also creates that parent, and nothing here
        ' deletes the folders.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "gsqlcmd-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function Run(ByVal folder As String, ParamArray args() As String) As RunResult
        Dim startInfo As New ProcessStartInfo("mono")
        ' The exe path must come first so that mono runs it and the test's args follow.
        ' ArgumentList passes each element as one argument, even a SQL query with spaces.
        startInfo.ArgumentList.Add(ExePath)
        For Each arg As String In args
            startInfo.ArgumentList.Add(arg)
        Next
        startInfo.WorkingDirectory = folder
        startInfo.UseShellExecute = False
        startInfo.RedirectStandardOutput = True
        startInfo.RedirectStandardError = True
        startInfo.StandardOutputEncoding = Encoding.UTF8
        startInfo.Environment("MONO_IOMAP") = "all"
        Using process As Process = Process.Start(startInfo)
            ' Standard error drains on another task while standard output is read. Reading the two
            ' one after the other could block forever once the child fills the unread pipe.
            Dim errorTask = process.StandardError.ReadToEndAsync()
            Dim output As String = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return New RunResult With {.ExitCode = process.ExitCode, .Output = output & errorTask.Result}
        End Using
    End Function

End Module

''' <summary>
''' The servers that .ci/run starts on this machine: user, password and database gsqlcmd.
''' </summary>
Public Module Databases

    Public ReadOnly Property PgPort As String = "5432"
    Public ReadOnly Property MySqlPort As String = "3306"

    ''' <summary>
    ''' Built from PgPort at module start. PgPort is initialised first only because it is declared
    ''' above; placed below, it would still be Nothing and the port would be empty.
    ''' </summary>
    Public ReadOnly Property PgNet As String = "Host=127.0.0.1;Port=" & PgPort & ";Database=gsqlcmd;Username=gsqlcmd;Password=gsqlcmd"
    Public ReadOnly Property MyNet As String = "Server=127.0.0.1;Port=" & MySqlPort & ";Database=gsqlcmd;Uid=gsqlcmd;Pwd=gsqlcmd"

    Public Function OdbcString(ByVal driver As String, ByVal port As String) As String
        Return "Driver={" & driver & "};Server=127.0.0.1;Port=" & port & ";Database=gsqlcmd;Uid=gsqlcmd;Pwd=gsqlcmd"
    End Function

    ''' <summary>Names a connection for each provider: pgnet, mynet, pgodbc and myodbc.</summary>
    Public Sub WriteProviderConnections(ByVal folder As String)
        WriteLocalConfig(folder,
            {"pgnet", "Npgsql", PgNet},
            {"mynet", "MySql.Data.MySqlClient", MyNet},
            {"pgodbc", "System.Data.Odbc", OdbcString("PostgreSQL Unicode", PgPort)},
            {"myodbc", "System.Data.Odbc", OdbcString("MySQL ODBC 8.0 Unicode Driver", MySqlPort)})
    End Sub

    ''' <summary>
    ''' Writes gsqlcmd.exe.config into the folder, the local configuration file, with the given
    ''' named connections: name, provider name and connection string.
    ''' </summary>
    Public Sub WriteLocalConfig(ByVal folder As String, ParamArray connections As String()())
        Dim sb As New StringBuilder()
        sb.AppendLine("<?xml version=""1.0"" encoding=""utf-8""?>")
        sb.AppendLine("<configuration>")
        sb.AppendLine("  <connectionStrings>")
        For Each c In connections
            ' Each row needs name, provider and connection string at indexes 0 to 2; a shorter row
            ' throws. Escape turns quotes, ampersands and angle brackets into entities, so each
            ' value stays one valid attribute.
            sb.AppendLine(String.Format("    <add name=""{0}"" providerName=""{1}"" connectionString=""{2}"" />",
                System.Security.SecurityElement.Escape(c(0)), System.Security.SecurityElement.Escape(c(1)), System.Security.SecurityElement.Escape(c(2))))
        Next
        sb.AppendLine("  </connectionStrings>")
        sb.AppendLine("</configuration>")
        ' Replaces any config already in the folder. WriteAllText uses UTF-8 without a byte order
        ' mark, matching the declaration.
        File.WriteAllText(Path.Combine(folder, "gsqlcmd.exe.config"), sb.ToString())
    End Sub

End Module
