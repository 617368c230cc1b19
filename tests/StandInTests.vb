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

    <Fact>
    Public Sub CreateSqlCeMakesTheFileOnceThenFails()
        Dim folder As String = NewSpacedFolder()
        Dim first As RunResult = Run(folder, "createSqlCe40", "x.sdf")
        Assert.Equal(0, first.ExitCode)
        Assert.Contains("SqlServerCe.4.0 database x.sdf has been created.", first.Output)
        Assert.True(File.Exists(Path.Combine(folder, "x.sdf")))

        Dim second As RunResult = Run(folder, "createSqlCe40", "x.sdf")
        Assert.Equal(4, second.ExitCode)
        Assert.DoesNotContain("has been created", second.Output)
    End Sub

    <Fact>
    Public Sub ExecuteRunsSqlOnSdfFile()
        Dim folder As String = NewSpacedFolder()
        Assert.Equal(0, Run(folder, "createSqlCe35", "old.sdf").ExitCode)
        Dim create As RunResult = Run(folder, "execute", "System.Data.SqlServerCe.3.5;Data Source=old.sdf", "CREATE TABLE items (id int, name nvarchar(40))")
        Assert.True(create.ExitCode = 0, create.Output)
        Assert.Equal(0, Run(folder, "execute", "System.Data.SqlServerCe.3.5;Data Source=old.sdf", "INSERT INTO items (id, name) VALUES (7, 'tea')").ExitCode)

        ' A bare .sdf path is a SQL Server Compact 4.0 connection.
        Dim result As RunResult = Run(folder, "execute", "old.sdf", "SELECT id, name FROM items", "/asCsv")
        Assert.Equal(0, result.ExitCode)
        Assert.Equal("id;""name""" & vbLf & "7;""tea""" & vbLf, result.Output.Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub ExecuteEngineCommandOnSdfFile()
        Dim folder As String = NewSpacedFolder()
        Run(folder, "createSqlCe40", "x.sdf")

        ' The command word matches in any case and runs the engine, not SQL.
        For Each command As String In {"Compact", "repair", "Shrink", "Upgrade"}
            Dim result As RunResult = Run(folder, "execute", "x.sdf", command)
            Assert.True(result.ExitCode = 0, command & ": " & result.Output)
            Assert.Equal("", result.Output.Trim())
        Next

        ' The engine's error for a missing file is printed.
        Dim missing As RunResult = Run(folder, "execute", "System.Data.SqlServerCe.4.0;Data Source=missing.sdf", "Compact")
        Assert.Equal(4, missing.ExitCode)
        Assert.Contains("missing.sdf", missing.Output)
    End Sub

    ''' <summary>Each config mode hands its configuration file's path to the connection manager.</summary>
    <Fact>
    Public Sub ConfigModesStartTheConnectionManagerWithTheFilePath()
        Dim folder As String = NewSpacedFolder()
        Dim local As RunResult = Run(folder, "localconfig")
        Assert.Equal(0, local.ExitCode)
        Assert.Contains("gConnectionManager: " & Path.Combine(folder, "gsqlcmd.exe.config") & vbLf, local.Output)

        Dim user As RunResult = Run(folder, "userconfig")
        Assert.Equal(0, user.ExitCode)
        Assert.Contains("gConnectionManager: " & Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) &
                        "\Galtario\gsqlcmd\gsqlcmd.exe.config" & vbLf, user.Output)

        Dim app As RunResult = Run(folder, "appconfig")
        Assert.Contains("gConnectionManager: " & ExePath & ".config" & vbLf, app.Output)
    End Sub

    <Fact>
    Public Sub HelpChmWithoutHelpFile()
        Dim result As RunResult = Run(NewFolder(), "help", "chm")
        Assert.Contains("gsqlcmd.chm not found", result.Output)
    End Sub

End Class
