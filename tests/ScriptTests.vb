''' <summary>
''' The parse and prepare jobs, and execute of scripts of several commands, as a user runs them.
''' </summary>
Public Class ScriptTests

    ''' <summary>
    ''' Tests here use mssql only with parse and prepare and never execute it, while pg and my point
    ''' at the local servers that the execute tests need.
    ''' </summary>
    Private Shared Function NewConfiguredFolder() As String
        Dim folder As String = NewFolder()
        WriteLocalConfig(folder,
            {"pg", "Npgsql", $"Server=127.0.0.1;Port={PgPort};Database=gsqlcmd;User Id=gsqlcmd;Password=gsqlcmd"},
            {"my", "MySql.Data.MySqlClient", $"Server=127.0.0.1;Port={MySqlPort};Database=gsqlcmd;User Id=gsqlcmd;Password=gsqlcmd"},
            {"mssql", "System.Data.SqlClient", "Data Source=.;Initial Catalog=x;Integrated Security=SSPI"})
        Return folder
    End Function

    Private Shared Function RunScript(ByVal folder As String, ByVal script As String, ParamArray args() As String) As RunResult
        ' Always written as script.sql, so a second RunScript in the same folder replaces the
        ' earlier script.
        File.WriteAllText(Path.Combine(folder, "script.sql"), script)
        Dim result As RunResult = Run(folder, args)
        ' Carriage returns are stripped so the expected text can use LF alone; files the program
        ' writes are read directly and are not normalised this way.
        result.Output = result.Output.Replace(vbCr, "")
        Return result
    End Function

    Private Shared Function TableName() As String
        ' Twelve hex digits of a new Guid give a 16-character name unique per call, so reruns or
        ' parallel tests never share a table.
        Return "scr_" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    <Fact>
    Public Sub ParseSplitsSqlServerScriptAtGoLines()
        Dim folder As String = NewConfiguredFolder()
        ' Only the bare GO line and the indented lowercase go are separators; GO inside a string,
        ' a block comment or a bracketed name stays in its command, and the print comment becomes
        ' an internal command.
        Dim script As String = "CREATE TABLE t (a varchar(10));" & vbCrLf &
            "INSERT INTO t VALUES ('GO');" & vbCrLf &
            "GO" & vbCrLf &
            "-- print Table filled" & vbCrLf &
            "PRINT 'Done; GO'" & vbCrLf &
            "/* GO" & vbCrLf & "*/" & vbCrLf &
            "SELECT * FROM [x" & vbCrLf & "GO]" & vbCrLf &
            "  go  " & vbCrLf
        Dim result As RunResult = RunScript(folder, script, "parse", "mssql", "script.sql")

        Assert.Equal(0, result.ExitCode)
        ' The final empty element makes the join end with a line feed after the last Command End.
        ' The trailing go adds no empty command.
        Assert.Equal(String.Join(vbLf,
            "-- Command Start", "CREATE TABLE t (a varchar(10));", "INSERT INTO t VALUES ('GO');", "-- Command End",
            "-- Internal Command Start", "Table filled", "-- Internal Command End",
            "-- Command Start", "PRINT 'Done; GO'", "/* GO", "*/", "SELECT * FROM [x", "GO]", "-- Command End", ""), result.Output)

        ' The output file gets the same text.
        result = RunScript(folder, script, "parse", "mssql", "script.sql", "parsed.sql")
        Assert.Equal(0, result.ExitCode)
        ' The output file is read raw, so its line breaks are checked as Environment.NewLine.
        Assert.Contains("-- Internal Command Start" & Environment.NewLine & "Table filled", File.ReadAllText(Path.Combine(folder, "parsed.sql")))
    End Sub

    ''' <summary>
    ''' Commands are separated by "|"; an internal (print) command starts with "!".
    ''' </summary>
    <Theory>
    <InlineData("pg", "CREATE FUNCTION f() RETURNS int AS $$ BEGIN RETURN 1; END; $$ LANGUAGE plpgsql;" & vbLf & "DO $x$ BEGIN RAISE NOTICE 'a;$$'; END $x$;",
        "CREATE FUNCTION f() RETURNS int AS $$ BEGIN RETURN 1; END; $$ LANGUAGE plpgsql|DO $x$ BEGIN RAISE NOTICE 'a;$$'; END $x$")>
    <InlineData("pg", "SELECT E'it\'s;', 'a''b;', ""c;d"", $1 /* x /* y; */ z; */;" & vbLf & "-- print Hello there;" & vbLf & "SELECT 2 -- two; three",
        "SELECT E'it\'s;', 'a''b;', ""c;d"", $1 /* x /* y; */ z; */|!Hello there|SELECT 2 -- two; three")>
    <InlineData("my", "INSERT INTO t VALUES ('it\'s;', ""a;b"", `c;d`);" & vbLf & "# don't; split" & vbLf & "SELECT 1;",
        "INSERT INTO t VALUES ('it\'s;', ""a;b"", `c;d`)|# don't; split" & vbLf & "SELECT 1")>
    <InlineData("my", "CREATE TRIGGER tr BEFORE INSERT ON t FOR EACH ROW IF new.a IS NULL THEN SET new.a = 1; END IF;" & vbLf & "-- print Trigger created;" & vbLf & ";;",
        "CREATE TRIGGER tr BEFORE INSERT ON t FOR EACH ROW IF new.a IS NULL THEN SET new.a = 1; END IF|!Trigger created")>
    <InlineData("Provider=OraOLEDB.Oracle;Data Source=x", "prompt Starting" & vbLf & "CREATE TRIGGER tr BEFORE INSERT ON t FOR EACH ROW" & vbLf & "BEGIN x := 1; END;" & vbLf & "/" & vbLf & "SELECT q'[a;b]' FROM dual;",
        "!Starting|CREATE TRIGGER tr BEFORE INSERT ON t FOR EACH ROW" & vbLf & "BEGIN x := 1; END;|SELECT q'[a;b]' FROM dual")>
    <InlineData("pg", "", "")>
    <InlineData("my", " " & vbLf & vbLf & " ;" & vbLf, "")>
    Public Sub ParseKeepsLiteralsCommentsAndBodiesTogether(ByVal connection As String, ByVal script As String, ByVal expected As String)
        ' The connection argument may be a configured name or a raw connection string, as the
        ' OraOLEDB case shows.
        Dim result As RunResult = RunScript(NewConfiguredFolder(), script, "parse", connection, "script.sql")

        Assert.Equal(0, result.ExitCode)
        ' Expands the compact form: "|" separates commands and a leading "!" marks an internal
        ' command. For example, "SELECT 1|!Hi" becomes "-- Command Start", "SELECT 1", "-- Command
        ' End", "-- Internal Command Start", "Hi", "-- Internal Command End", each followed by a
        ' line feed.
        Dim text As New Text.StringBuilder()
        ' An empty expected value means no output at all. Splitting "" would yield one empty
        ' command and wrongly expect a Command Start block.
        If expected.Length > 0 Then
            For Each command As String In expected.Split("|"c)
                If command.StartsWith("!") Then
                    text.Append("-- Internal Command Start" & vbLf & command.Substring(1) & vbLf & "-- Internal Command End" & vbLf)
                Else
                    text.Append("-- Command Start" & vbLf & command & vbLf & "-- Command End" & vbLf)
                End If
            Next
        End If
        ' Exact comparison, so each command's trailing semicolon must be dropped and lone
        ' semicolons must produce nothing.
        Assert.Equal(text.ToString(), result.Output)
    End Sub

    <Theory>
    <InlineData("pg", "SELECT * FROM t WHERE id = :id AND name = :name AND note = :note", "id=5;name=O'Brien",
        "SELECT * FROM t WHERE id = '5' AND name = 'O''Brien' AND note IS NULL")>
    <InlineData("mssql", "SELECT * FROM t WHERE d < @d AND f = @f", "d=date();f=FileName(/data/x.csv)",
        "SELECT * FROM t WHERE d < '{today} 00:00:00' AND f = N'x.csv'")>
    <InlineData("pg", "UPDATE t SET fromdate = :d, a = :w WHERE b = NULLIF(:n, '') AND c != :w AND asset = :v", "n=1",
        "UPDATE t SET fromdate = NULL, a = NULL WHERE b = NULLIF('1', '') AND c != NULL AND asset IS NULL")>
    <InlineData("pg", "SELECT * FROM t WHERE id = :id AND id2 = :id2", "id=1;id2=2",
        "SELECT * FROM t WHERE id = '1' AND id2 = '2'")>
    Public Sub PrepareSetsParameterValues(ByVal connection As String, ByVal query As String, ByVal values As String, ByVal expected As String)
        Dim folder As String = NewConfiguredFolder()
        ' {today} becomes the local date as eight digits, year, month, day, to match the value the
        ' date() setting produces.
        expected = expected.Replace("{today}", DateTime.Now.ToString("yyyyMMdd"))
        ' The /set value lists name=value pairs separated by semicolons. Per the data, a parameter
        ' left unset becomes NULL, "= :note" becomes "IS NULL", and quotes in values are doubled.
        Dim result As RunResult = Run(folder, "prepare", connection, query, "/set=" & values)

        Assert.Equal(0, result.ExitCode)
        ' Trim drops the trailing line break so only the prepared SQL is compared.
        Assert.Equal(expected, result.Output.Trim())

        ' A query file, written to an output file.
        File.WriteAllText(Path.Combine(folder, "q.sql"), query)
        ' Here the second argument is a file name and the third an output file, so the query text
        ' is read from q.sql.
        result = Run(folder, "prepare", connection, "q.sql", "out.sql", "/set=" & values)
        Assert.Equal(0, result.ExitCode)
        Assert.Equal(expected, File.ReadAllText(Path.Combine(folder, "out.sql")).Trim())
    End Sub

    <Theory>
    <InlineData("pg", "DO $$ BEGIN RAISE NOTICE 'Notice from the server'; END $$;", "Notice from the server")>
    <InlineData("my", "DROP TABLE IF EXISTS no_such_table_here;", "Unknown table")>
    Public Sub ExecuteRunsScriptWithPrintLinesAndServerMessages(ByVal connection As String, ByVal messageCommand As String, ByVal message As String)
        Dim table As String = TableName()
        ' The values 'a;b' and 'GO' check that neither a semicolon inside a string nor the word GO
        ' splits a command in pg or my.
        Dim script As String = $"CREATE TABLE {table} (id int, name varchar(20));" & vbLf &
            $"INSERT INTO {table} VALUES (1, 'a;b'), (2, 'GO');" & vbLf &
            "-- print Rows inserted;" & vbLf &
            messageCommand & vbLf &
            $"SELECT id, name FROM {table} ORDER BY id;" & vbLf &
            $"SELECT count(*) AS total FROM {table};" & vbLf &
            $"DROP TABLE {table};" & vbLf
        Dim result As RunResult = RunScript(NewConfiguredFolder(), script, "execute", connection, "script.sql")

        ' Passing the output as the message shows the program's error text when the run fails.
        Assert.True(result.ExitCode = 0, result.Output)
        Dim lines As String() = result.Output.Split(vbLf)
        ' Contains over the split lines needs a line exactly equal to "Rows inserted", so the
        ' print's trailing semicolon must be removed.
        Assert.Contains("Rows inserted", lines)
        Assert.Contains(message, result.Output)
        ' Rows are expected as space-separated values alone on a line, with surrounding padding
        ' allowed by the multiline pattern.
        Assert.Matches("(?m)^\s*1 a;b\s*$", result.Output)
        Assert.Matches("(?m)^\s*2 GO\s*$", result.Output)
        Assert.Matches("(?m)^total\s*$", result.Output)
    End Sub

    <Fact>
    Public Sub ExecuteErrorInThirdCommandStopsAndRollsBack()
        Dim folder As String = NewConfiguredFolder()
        Dim table As String = TableName()
        ' The table is created in its own run so it exists outside the script's transaction and
        ' survives the rollback.
        Assert.Equal(0, Run(folder, "execute", "pg", $"CREATE TABLE {table} (id int)").ExitCode)
        Try
            Dim script As String = $"INSERT INTO {table} VALUES (1);" & vbLf &
                "-- print after first;" & vbLf &
                $"INSERT INTO {table} VALUES (2);" & vbLf &
                $"SELEC * FROM {table};" & vbLf &
                "-- print never;" & vbLf &
                $"INSERT INTO {table} VALUES (3);" & vbLf
            Dim result As RunResult = RunScript(folder, script, "execute", "pg", "script.sql")
            ' Exit code 4 marks the execution error. The misspelled SELEC is the third SQL
            ' command.
            Assert.Equal(4, result.ExitCode)
            Assert.Contains("Execution error", result.Output)
            ' The print before the failing command appears and the one after it does not, showing
            ' that execution stops at the error.
            Assert.Contains("after first", result.Output)
            Assert.DoesNotContain("never", result.Output)
            ' A count of 0 shows that the two inserts before the error were rolled back.
            Assert.Matches("(?m)^\s*0\s*$", Run(folder, "execute", "pg", $"SELECT count(*) AS n FROM {table}").Output)

            ' Without a transaction the error is printed and the script goes on.
            result = RunScript(folder, script, "execute", "pg", "script.sql", "/noTransaction")
            Assert.Equal(0, result.ExitCode)
            Assert.Contains("never", result.Output)
            ' The table was empty after the rollback; this run inserts 1 and 2, prints the error,
            ' then inserts 3, giving a count of 3.
            Assert.Matches("(?m)^\s*3\s*$", Run(folder, "execute", "pg", $"SELECT count(*) AS n FROM {table}").Output)
        Finally
            ' Drops the table even when an assertion fails; the result of this run is not checked.
            Run(folder, "execute", "pg", $"DROP TABLE {table}")
        End Try
    End Sub

End Class
