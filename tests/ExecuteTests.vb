Imports System.Text

''' <summary>
''' The connections and execute jobs on PostgreSQL and MariaDB, through Npgsql, MySql.Data and
''' both ODBC drivers.
''' </summary>
Public Class ExecuteTests

    ''' <summary>A folder whose gsqlcmd.exe.config names a connection for each provider.</summary>
    Private Shared Function NewFolder() As String
        Dim folder = Program.NewFolder()
        Databases.WriteProviderConnections(folder)
        Return folder
    End Function

    ''' <summary>The connection argument: a configured name, or a plain connection string.</summary>
    Private Shared Function Connection(ByVal name As String, ByVal named As Boolean) As String
        ' A configured name is passed as is. Otherwise a plain string is built: for the .NET
        ' providers, the provider name and a semicolon before the connection string.
        If named Then Return name
        Select Case name
            Case "pgnet" : Return "Npgsql;" & PgNet
            Case "mynet" : Return "MySql.Data.MySqlClient;" & MyNet
            Case "pgodbc" : Return OdbcString("PostgreSQL Unicode", Databases.PgPort)
            Case Else : Return OdbcString("MariaDB Unicode", Databases.MySqlPort)
        End Select
    End Function

    ''' <summary>Integer, decimal, text with a separator and quotes, date-time and NULL.</summary>
    Private Shared Function Sample(ByVal name As String) As String
        ' The same date-time literal is written in each dialect, so every provider must print it
        ' the same way.
        Dim created = If(name.StartsWith("pg"), "timestamp '2024-01-02 03:04:05'", "cast('2024-01-02 03:04:05' as datetime)")
        Dim note = If(name.StartsWith("pg"), "cast(null as text)", "null")
        ' Row 1 holds a name with the semicolon separator and double quotes and a NULL note, to
        ' test quoting and an empty cell; row 2 is plain.
        Return "select 1 as id, 12.50 as amount, 'a;b ""q""' as name, " & created & " as created, " & note & " as note" &
            " union all select 2, -3.25, 'plain', " & created & ", 'x'"
    End Function

    Private Shared Function RunOk(ByVal folder As String, ParamArray args() As String) As String
        Dim result = Program.Run(folder, args)
        Assert.True(result.ExitCode = 0, result.Output)
        ' Carriage returns are removed, so the expected strings use vbLf alone.
        Return result.Output.Replace(vbCr, "")
    End Function

    Private Shared Function ReadFile(ByVal folder As String, ByVal fileName As String) As String
        Return File.ReadAllText(Path.Combine(folder, fileName)).Replace(vbCr, "")
    End Function

    <Fact>
    Public Sub ConnectionsListsTheLocalFile()
        Dim output = RunOk(NewFolder(), "connections")
        ' All four configured names must be listed in this order, each after LocalConfig and its
        ' padding.
        Assert.Contains("LocalConfig     pgnet" & vbLf & "LocalConfig     mynet" & vbLf & "LocalConfig     pgodbc" & vbLf & "LocalConfig     myodbc" & vbLf, output)
    End Sub

    ''' <summary>
    ''' Each provider by a configured name and by a plain string: a .NET provider name first,
    ''' or the ODBC string (MariaDB's driver under its own name).
    ''' </summary>
    <Theory>
    <InlineData("pgnet", True)>
    <InlineData("pgnet", False)>
    <InlineData("mynet", True)>
    <InlineData("mynet", False)>
    <InlineData("pgodbc", True)>
    <InlineData("pgodbc", False)>
    <InlineData("myodbc", True)>
    <InlineData("myodbc", False)>
    Public Sub ExecuteWritesTheRowsAsText(ByVal name As String, ByVal named As Boolean)
        ' Every provider and both connection forms must give the same text table: numbers
        ' right-aligned, the date-time as MM/dd/yyyy HH:mm:ss, and the NULL note as an empty cell.
        Dim output = RunOk(NewFolder(), "execute", Connection(name, named), Sample(name))
        Assert.Equal(
            "id amount name    created             note" & vbLf &
            " 1  12.50 a;b ""q"" 01/02/2024 03:04:05 " & vbLf &
            " 2  -3.25 plain   01/02/2024 03:04:05 x" & vbLf, output)
    End Sub

    <Fact>
    Public Sub OutputFormatIsChosenByOptionThenExtension()
        ' The extension chooses, an option overrides it, and an unknown one is refused.
        Dim folder = NewFolder()
        ' The .csv extension chooses CSV: text columns and their headers are quoted, numbers and
        ' dates are not, and the NULL note becomes an empty quoted field.
        RunOk(folder, "execute", "pgnet", Sample("pgnet"), "out.csv")
        Assert.Contains("id;amount;""name"";created;""note""" & vbLf & "1;12.50;""a;b """"q"""""";01/02/2024 03:04:05;""""", ReadFile(folder, "out.csv"))
        ' The .htm extension would choose HTML; /outputFormat=txt makes it the text table instead.
        RunOk(folder, "execute", "pgnet", Sample("pgnet"), "out.htm", "/outputFormat=txt")
        Assert.Contains(" 2  -3.25 plain", ReadFile(folder, "out.htm"))
        ' An unknown format exits with 2, not the 3 used for connection errors.
        Dim result = Program.Run(folder, "execute", "pgnet", Sample("pgnet"), "/outputFormat=xml")
        Assert.Equal(2, result.ExitCode)
        Assert.Contains("Unknown format: xml", result.Output)
    End Sub

    ''' <summary>With no mode name, the connection comes first and the job is execute.</summary>
    <Fact>
    Public Sub DefaultModeExecutesTheQuery()
        Dim folder = NewFolder()
        ' With no mode name the first argument is the connection, and out.csv still chooses CSV; a
        ' leading byte-order mark is trimmed before comparing.
        RunOk(folder, "pgnet", "select 7 as n union all select 8", "out.csv")
        Assert.Equal("n" & vbLf & "7" & vbLf & "8" & vbLf, ReadFile(folder, "out.csv").TrimStart(ChrW(&HFEFF)))
    End Sub

    <Fact>
    Public Sub AppendWritesTheHeaderOnce()
        Dim folder = NewFolder()
        RunOk(folder, "execute", "mynet", Sample("mynet"), "out.csv")
        RunOk(folder, "execute", "myodbc", Sample("myodbc"), "out.csv", "/append")
        ' One header and two rows from each provider make 5 lines. lines(1) and lines(3) are each
        ' provider's first row and must match.
        Dim lines = ReadFile(folder, "out.csv").TrimEnd().Split(vbLf(0))
        Assert.Equal(5, lines.Length)
        Assert.Equal(1, lines.Count(Function(line) line.StartsWith("id;")))
        Assert.Equal(lines(1), lines(3))

        ' Without /append the file is written anew; headers, added ones too, can be left out or numbered.
        RunOk(folder, "execute", "pgnet", "select 7 as n", "out.csv", "/noHeaders", "/add=src=ex")
        ' /noHeaders drops the header line; the added src column comes first, and its value is
        ' quoted as text.
        Assert.Equal("""ex"";7" & vbLf, ReadFile(folder, "out.csv"))
        Dim output = RunOk(folder, "execute", "pgodbc", "select 1 as n union all select 2", "/addRowNum")
        ' /addRowNum adds a numbered # column before the query's columns in the text table.
        Assert.Equal("# n" & vbLf & "1 1" & vbLf & "2 2" & vbLf, output)
    End Sub

    <Fact>
    Public Sub CsvAndHtmlOptions()
        Dim folder = NewFolder()
        Dim output = RunOk(folder, "execute", "pgnet", Sample("pgnet"), "/asCsv", "/outputSeparator=,", "/quoteChar='",
                           "/escapeChar=\", "/dateTimeFormat=yyyy-MM-dd HH:mm", "/add=src=pg")
        ' The quote character ' wraps text fields and the headers of text columns. An inner double
        ' quote is escaped with a backslash. The added src column keeps double quotes, and the
        ' dates follow /dateTimeFormat.
        Assert.Equal("""src"",id,amount,'name',created,'note'" & vbLf &
                     """pg"",1,12.50,'a;b \""q\""',2024-01-02 03:04,''" & vbLf &
                     """pg"",2,-3.25,'plain',2024-01-02 03:04,'x'" & vbLf, output)
        ' A column that the query leaves unnamed is headed with the name the server gives it.
        Assert.Equal("?column?;""b""" & vbLf & "1;""x""" & vbLf, RunOk(folder, "execute", "pgnet", "select 1, 'x' as b", "/asCsv"))

        ' {title} is filled from /title, and [rows] marks where the table goes through
        ' /placeHolder.
        File.WriteAllText(Path.Combine(folder, "page.htm"), "<html><head><title>{title}</title></head><body>[rows]</body></html>")
        RunOk(folder, "execute", "mynet", "select 5 as n", "out.htm", "/template=page.htm", "/title=Report", "/placeHolder=[rows]")
        Assert.Equal("<html><head><title>Report</title></head><body><table>" & vbLf & "<tr><th>n</th></tr>" & vbLf &
                     "<tr><td>5</td></tr>" & vbLf & "</table></body></html>", ReadFile(folder, "out.htm").TrimStart(ChrW(&HFEFF)))

        ' The built-in template names the output code page.
        RunOk(folder, "execute", "pgnet", "select 1 as a", "c.htm", "/outputCodepage=1252")
        ' The charset text is matched without regard to case.
        Assert.Contains("charset=windows-1252", ReadFile(folder, "c.htm"), StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub ExecuteRunsAScriptFileInItsCodePage()
        Dim folder = NewFolder()
        ' CodePagesEncodingProvider supplies code page 1251, which .NET does not include by
        ' default; the same encoding writes the script and reads the output.
        Dim cp1251 = CodePagesEncodingProvider.Instance.GetEncoding(1251)
        File.WriteAllText(Path.Combine(folder, "script.sql"), "select 'Привет' as greeting;" & vbLf & "select 2 as n;" & vbLf, cp1251)
        ' /inputCodepage=1251 decodes the script's bytes. The two statements give two results,
        ' each with its own header, written to out.txt in code page 1251.
        RunOk(folder, "execute", "myodbc", "script.sql", "out.txt", "/inputCodepage=1251", "/outputCodepage=1251")
        Assert.Equal("greeting" & vbLf & "Привет" & vbLf & "n" & vbLf & "2" & vbLf,
                     File.ReadAllText(Path.Combine(folder, "out.txt"), cp1251).Replace(vbCr, ""))
    End Sub

    ''' <summary>A PostgreSQL function that returns a refcursor prints the cursor's rows.</summary>
    <Fact>
    Public Sub RefcursorPrintsTheCursorsRows()
        Dim folder = NewFolder()
        RunOk(folder, "execute", "pgnet", "CREATE OR REPLACE FUNCTION exec_cursor() RETURNS refcursor AS $$ DECLARE c refcursor; " &
              "BEGIN OPEN c FOR SELECT 1 AS a UNION ALL SELECT 2; RETURN c; END; $$ LANGUAGE plpgsql")
        ' Both Npgsql and the PostgreSQL ODBC driver must print the cursor's rows, not the cursor
        ' value itself.
        For Each name In {"pgnet", "pgodbc"}
            Assert.Equal("a" & vbLf & "1" & vbLf & "2" & vbLf, RunOk(folder, "execute", name, "select exec_cursor()"))
        Next
    End Sub

    ''' <summary>An unknown connection stops with exit code 3; a server error with 4.</summary>
    <Theory>
    <InlineData("nosuch", "select 1", "", 3, "Unknown connection: nosuch")>
    <InlineData("Host=127.0.0.1;Database=gsqlcmd", "select 1", "", 3, "Unknown connection: Host=127.0.0.1")>
    <InlineData("Driver={No Such Driver};Server=x", "select 1", "", 3, "Unknown connection: Driver={No Such Driver}")>
    <InlineData("DSN=nosuch", "select 1", "", 3, "Unknown connection: DSN=nosuch")>
    <InlineData("pgnet", "selec 1", "", 4, "Execution error: 42601: syntax error at or near ""selec""")>
    <InlineData("pgodbc", "selec 1", "", 4, "Execution error: ERROR: syntax error at or near ""selec""")>
    <InlineData("mynet", "selec 1", "", 4, "Execution error: You have an error in your SQL syntax")>
    <InlineData("myodbc", "selec 1", "", 4, "You have an error in your SQL syntax")>
    <InlineData("pgnet", "select pg_sleep(3)", "/commandTimeout=1", 4, "Execution error: ")>
    <InlineData("pgnet", "select * from no_such_table commit", "", 4, "Execution error: 42P01: relation ""no_such_table"" does not exist")>
    Public Sub ErrorsSetTheExitCode(ByVal connection As String, ByVal query As String, ByVal options As String, ByVal exitCode As Integer, ByVal message As String)
        ' options holds one argument or none; an empty string adds nothing.
        Dim args As New List(Of String) From {"execute", connection, query}
        If options <> "" Then args.Add(options)
        Dim result = Program.Run(NewFolder(), args.ToArray())
        Assert.Equal(exitCode, result.ExitCode)
        ' Contains is used because a server message goes on past the expected start. In the
        ' timeout case only the Execution error prefix is checked.
        Assert.Contains(message, result.Output)
    End Sub

End Class
