''' <summary>
''' The jobs that need no database: help, stamp and the usage errors.
''' </summary>
Public Class CommandLineTests

    <Fact>
    Public Sub NoArgumentsShowsShortHelp()
        ' With no arguments the short help carries the banner but not the mode list, and the exit
        ' code is 1.
        Dim result = Program.Run(Program.NewFolder())
        Assert.Equal(1, result.ExitCode)
        Assert.Contains("gsqlcmd 2.0 Express Edition", result.Output)
        Assert.DoesNotContain("createSqlCe40", result.Output)
    End Sub

    <Theory>
    <InlineData("/?")>
    <InlineData("help")>
    Public Sub HelpListsModesAndOptions(ByVal args As String)
        ' Both "/?" and "help" print the full help, which lists the modes and options, and also
        ' exit with 1.
        Dim result = Program.Run(Program.NewFolder(), args.Split(" "c))
        Assert.Equal(1, result.ExitCode)
        Assert.Contains("gsqlcmd 2.0 Express Edition", result.Output)
        Assert.Contains("createSqlCe40", result.Output)
        Assert.Contains("/inputCodepage", result.Output)
    End Sub

    <Fact>
    Public Sub StampPrintsNowInTheGivenFormat()
        Dim folder = Program.NewFolder()
        Dim result = Program.Run(folder, "stamp")
        Assert.Equal(0, result.ExitCode)
        ' The default stamp is eight digits, a dash and six digits.
        Assert.Matches("^\d{8}-\d{6}\s*$", result.Output)

        ' Mode names ignore case, and a second parameter is used as a .NET date format string.
        result = Program.Run(folder, "STAMP", "yyyy-MM-dd")
        Assert.Equal(0, result.ExitCode)
        Assert.Equal(DateTime.Now.ToString("yyyy-MM-dd"), result.Output.Trim())
    End Sub

    <Theory>
    <InlineData("nosuchmode", "Unknown mode: nosuchmode")>
    <InlineData("stamp /nosuchoption", "Unknown option: /nosuchoption")>
    <InlineData("stamp a b c", "Parameter 5 is not allowed: c")>
    <InlineData("insert", "Not enough parameters.")>
    Public Sub UsageErrorsExitWithTwo(ByVal args As String, ByVal message As String)
        ' Usage errors exit with 2. In "stamp a b c" the executable is parameter 1 and stamp is 2,
        ' so c is parameter 5.
        Dim result = Program.Run(Program.NewFolder(), args.Split(" "c))
        Assert.Equal(2, result.ExitCode)
        Assert.Contains(message, result.Output)
    End Sub

    <Fact>
    Public Sub PathStartingWithSlashStaysAParameter()
        ' A value starting with "/" that is not a known option stays a file parameter, so the run
        ' fails with 3, the missing-file code, and not with an unknown-option error.
        Dim result = Program.Run(Program.NewFolder(), "fmt", "/no/such/file.csv", "/inputCodepage=65001")
        Assert.Equal(3, result.ExitCode)
        Assert.DoesNotContain("Unknown option", result.Output)
    End Sub

End Class
