Imports System.Diagnostics
Imports System.Reflection
Imports System.Text

''' <summary>
''' Runs the built gsqlcmd.exe under Mono, as a user does, in a folder of its own.
''' </summary>
Public Class RunResult
    Public Property ExitCode As Integer
    Public Property Output As String
End Class

Public Module Program

    Public ReadOnly Property ExePath As String
        Get
            Dim value As String = GetType(Program).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().
                First(Function(a) a.Key = "ProgramPath").Value
            Return Path.GetFullPath(value)
        End Get
    End Property

    ''' <summary>A new empty folder for one test.</summary>
    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "gsqlcmd-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function Run(ByVal folder As String, ParamArray args() As String) As RunResult
        Dim startInfo As New ProcessStartInfo("mono")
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

    Public ReadOnly Property PgPort As String = If(Environment.GetEnvironmentVariable("GSQLCMD_PG_PORT"), "5432")
    Public ReadOnly Property MySqlPort As String = If(Environment.GetEnvironmentVariable("GSQLCMD_MYSQL_PORT"), "3306")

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
            sb.AppendLine(String.Format("    <add name=""{0}"" providerName=""{1}"" connectionString=""{2}"" />",
                System.Security.SecurityElement.Escape(c(0)), System.Security.SecurityElement.Escape(c(1)), System.Security.SecurityElement.Escape(c(2))))
        Next
        sb.AppendLine("  </connectionStrings>")
        sb.AppendLine("</configuration>")
        File.WriteAllText(Path.Combine(folder, "gsqlcmd.exe.config"), sb.ToString())
    End Sub

End Module
