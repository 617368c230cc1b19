''' <summary>
''' Jobs that hand work to outside programs, run here through the stand-ins that stubs/install.sh
''' puts in place: the SQL Server Compact engine and the connection manager.
''' </summary>
Public Class StandInTests

    ''' <summary>A new folder whose path has a space in it.</summary>
    Private Shared Function NewSpacedFolder() As String
        Dim folder As String = Path.Combine(NewFolder(), "with space")
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Theory>
    <InlineData("createSqlCe40", "4.0")>
    <InlineData("createSqlCe35", "3.5")>
    Public Sub CreateSqlCeMakesTheFileOnceThenFailsWithTheEnginesError(ByVal mode As String, ByVal version As String)
        Dim folder As String = NewSpacedFolder()
        Dim first As RunResult = Run(folder, mode, "x.sdf")
        Assert.Equal(0, first.ExitCode)
        Assert.Contains("SqlServerCe." & version & " database x.sdf has been created.", first.Output)
        Assert.True(File.Exists(Path.Combine(folder, "x.sdf")))

        Dim second As RunResult = Run(folder, mode, "x.sdf")
        Assert.Equal(4, second.ExitCode)
        Assert.Contains("already exists", second.Output)
        Assert.DoesNotContain("has been created", second.Output)
    End Sub

    <Fact>
    Public Sub ExecuteEngineCommandOnSdfFile()
        Dim folder As String = NewSpacedFolder()
        Run(folder, "createSqlCe40", "x.sdf")

        ' A bare .sdf path is a SQL Server Compact 4.0 connection; the command word matches in any case.
        Dim compact As RunResult = Run(folder, "execute", "x.sdf", "Compact")
        Assert.Equal(0, compact.ExitCode)
        Assert.Equal("", compact.Output.Trim())
        Assert.Equal(0, Run(folder, "execute", "x.sdf", "shrink").ExitCode)
        Assert.True(File.Exists(Path.Combine(folder, "x.sdf")))

        ' The engine refuses a missing file, and its message is printed.
        Dim missing As RunResult = Run(folder, "execute", "System.Data.SqlServerCe.4.0;Data Source=missing.sdf", "Compact")
        Assert.Equal(4, missing.ExitCode)
        Assert.Contains("missing.sdf", missing.Output)
        Assert.False(File.Exists(Path.Combine(folder, "missing.sdf")))
    End Sub

    <Fact>
    Public Sub ConfigModesStartTheConnectionManagerWithTheFilePath()
        Dim folder As String = NewSpacedFolder()
        Dim localConfig As String = Path.Combine(folder, "gsqlcmd.exe.config")

        Dim absent As RunResult = Run(folder, "localconfig")
        Assert.Equal(0, absent.ExitCode)
        Assert.Contains("gConnectionManager: " & localConfig & vbLf & "The file does not exist.", absent.Output)

        WriteLocalConfig(folder, {"pg1", "Npgsql", "Host=127.0.0.1"}, {"ce1", "System.Data.SqlServerCe.4.0", "Data Source=x.sdf"})
        Dim present As RunResult = Run(folder, "localconfig")
        Assert.Contains("gConnectionManager: " & localConfig & vbLf & "Connections: 2" & vbLf & "pg1" & vbLf & "ce1", present.Output)

        Dim app As RunResult = Run(folder, "appconfig")
        Assert.Contains("gConnectionManager: " & ExePath & ".config" & vbLf, app.Output)
    End Sub

    <Fact>
    Public Sub HelpChmWithoutHelpFile()
        Dim result As RunResult = Run(NewFolder(), "help", "chm")
        Assert.Contains("gsqlcmd.chm not found", result.Output)
    End Sub

End Class
