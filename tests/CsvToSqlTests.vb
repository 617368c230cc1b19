Imports System.Text

''' <summary>
''' The insert, update, delete and merge jobs: SQL from a CSV file and the metadata of a table,
''' view, procedure, function or SQL code file, on PostgreSQL and MariaDB through Npgsql,
''' MySql.Data and ODBC; the generated SQL is then run with execute.
''' </summary>
Public Class CsvToSqlTests

    ''' <summary>A folder with a connection per provider and the sample CSV file data.csv.</summary>
    Private Shared Function NewFolder() As String
        ' The provider connections are written into the folder before the CSV file, so every job
        ' run there can name pgnet, mynet, pgodbc or myodbc as its connection.
        Dim folder = Program.NewFolder()
        Databases.WriteProviderConnections(folder)
        ' An integer key, text holding a quote, a separator and a backslash, a decimal, a date and
        ' an empty cell.
        File.WriteAllText(Path.Combine(folder, "data.csv"),
            "id,name,amount,created,note" & vbLf &
            "1,""O'Brien, Pat"",12.5,2024-01-15,first" & vbLf &
            "2,Smith,3.75,2024-02-29," & vbLf &
            "3,""A """"quoted"""" name"",-1.25,2023-12-31,third" & vbLf &
            "4,Lee,0,2024-03-01,4th" & vbLf &
            "5,Back\slash,100.01,2024-04-30,fifth" & vbLf)
        ' Five data rows follow the header, so the insert tests expect one statement per row and,
        ' on a newly created identity table, ids 1 to 5 in file order.
        Return folder
    End Function

    ''' <summary>
    ''' Names starting with pg (pgnet, pgodbc) take the PostgreSQL branches; any other name, here
    ''' mynet and myodbc, gets the MariaDB SQL.
    ''' </summary>
    Private Shared Function IsPg(ByVal connection As String) As Boolean
        Return connection.StartsWith("pg")
    End Function

    ''' <summary>Runs the program and asserts exit code 0.</summary>
    Private Shared Function Ok(ByVal folder As String, ParamArray args() As String) As String
        ' The joined arguments and the output form the failure message, so a failing job shows its
        ' command line; the output is returned with its line endings, which callers split with
        ' Lines.
        Dim result = Program.Run(folder, args)
        Assert.True(result.ExitCode = 0, String.Join(" ", args) & ": " & result.Output)
        Return result.Output
    End Function

    ''' <summary>A new table with an identity key: id, name (not null), amount, created, note.</summary>
    Private Shared Sub CreateTable(ByVal folder As String, ByVal connection As String, ByVal table As String)
        ' The drop lets a test run again on the same server; on PostgreSQL CASCADE also drops
        ' objects that depend on the table. On a new table, serial and AUTO_INCREMENT both hand
        ' out ids from 1.
        If IsPg(connection) Then
            Ok(folder, "execute", connection, "DROP TABLE IF EXISTS " & table & " CASCADE; CREATE TABLE " & table &
               " (id serial PRIMARY KEY, name varchar(50) NOT NULL, amount numeric(10,2), created date, note text)")
        Else
            Ok(folder, "execute", connection, "DROP TABLE IF EXISTS " & table & "; CREATE TABLE " & table &
               " (id int AUTO_INCREMENT PRIMARY KEY, name varchar(50) NOT NULL, amount decimal(10,2), created date, note text)")
        End If
    End Sub

    ''' <summary>The new table, with the rows of data.csv inserted by the insert job.</summary>
    Private Shared Sub CreateTableWithRows(ByVal folder As String, ByVal connection As String, ByVal table As String)
        CreateTable(folder, connection, table)
        ' The insert job writes insert.sql instead of printing it, and execute then runs that
        ' file; the key is left to the server, so the five rows get ids 1 to 5.
        Ok(folder, "insert", connection, "data.csv", "insert.sql", "/table=" & table)
        Ok(folder, "execute", connection, "insert.sql")
    End Sub

    ''' <summary>The table's rows as CSV lines after the header.</summary>
    Private Shared Function Rows(ByVal folder As String, ByVal connection As String, ByVal table As String) As String()
        ' The expected strings in the tests are written against this form: semicolon-separated
        ' fields, text quoted, dates as yyyy-MM-dd and amounts with the column's two decimals.
        ' Ordering by id makes index 0 the row with id 1.
        Dim output = Ok(folder, "execute", connection, "SELECT id, name, amount, created, note FROM " & table & " ORDER BY id", "/asCsv", "/dateFormat=yyyy-MM-dd")
        Return Lines(output).Skip(1).ToArray()
    End Function

    Private Shared Function Lines(ByVal text As String) As String()
        ' Both CRLF and LF are split and empty entries are dropped, so a trailing newline adds no
        ' element and line counts such as 5 statements hold.
        Return text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Theory>
    <InlineData("pgnet")>
    <InlineData("mynet")>
    <InlineData("pgodbc")>
    <InlineData("myodbc")>
    Public Sub InsertWritesAStatementPerRowThatExecuteRuns(ByVal connection As String)
        Dim folder = NewFolder()
        ' The connection name in the table name keeps the four InlineData runs on separate tables.
        Dim table = "csvsql_ins_" & connection
        CreateTable(folder, connection, table)

        Ok(folder, "insert", connection, "data.csv", "insert.sql", "/table=" & table)
        Dim sql = Lines(File.ReadAllText(Path.Combine(folder, "insert.sql")))
        ' Five data rows give five lines; the header row gives no statement.
        Assert.Equal(5, sql.Length)
        ' The identity key is left to the server.
        Assert.All(sql, Sub(line) Assert.DoesNotContain("id""", line.Replace("`", """")))

        ' The rows read back show the doubled CSV quote of row 3 stored as one quote, the
        ' backslash unchanged on both servers, and amounts padded to the scale, so 12.5 becomes
        ' 12.50 and 0 becomes 0.00.
        Ok(folder, "execute", connection, "insert.sql")
        Assert.Equal({"1;""O'Brien, Pat"";12.50;2024-01-15;""first""",
                      "2;""Smith"";3.75;2024-02-29;""""",
                      "3;""A """"quoted"""" name"";-1.25;2023-12-31;""third""",
                      "4;""Lee"";0.00;2024-03-01;""4th""",
                      "5;""Back\slash"";100.01;2024-04-30;""fifth"""}, Rows(folder, connection, table))
    End Sub

    <Theory>
    <InlineData("pgnet")>
    <InlineData("myodbc")>
    Public Sub UpdateSetsTheColumnsOfEachRowByItsKey(ByVal connection As String)
        Dim folder = NewFolder()
        Dim table = "csvsql_upd_" & connection
        CreateTableWithRows(folder, connection, table)

        ' update.csv names only id, name and amount, so rows 2 and 4 keep the created and note
        ' values they were inserted with.
        File.WriteAllText(Path.Combine(folder, "update.csv"), "id,name,amount" & vbLf & "2,Smyth,4" & vbLf & "4,Lea,5.5" & vbLf)
        ' With no output file the job prints the SQL. The PostgreSQL form uses double-quoted names
        ' and upper-case keywords, the MariaDB form backquotes and lower case; the amount 4 stays
        ' an unquoted number.
        Dim sql = Ok(folder, "update", connection, "update.csv", "/table=" & table)
        Assert.Contains(If(IsPg(connection), "UPDATE ""csvsql_upd_pgnet"" SET ""name"" = 'Smyth', ""amount"" = 4 WHERE ""id"" = 2;",
                                             "update `csvsql_upd_myodbc` set `name` = 'Smyth', `amount` = 4 where `id` = 2;"), sql)

        ' The same job with update.sql as an extra argument writes the statements to that file for
        ' execute.
        Ok(folder, "update", connection, "update.csv", "update.sql", "/table=" & table)
        Ok(folder, "execute", connection, "update.sql")
        Dim found = Rows(folder, connection, table)
        ' found(1) is id 2 and found(3) is id 4, because Rows orders by id and the ids run 1 to 5;
        ' the amount 4 reads back as 4.00 through numeric(10,2).
        Assert.Equal("2;""Smyth"";4.00;2024-02-29;""""", found(1))
        Assert.Equal("4;""Lea"";5.50;2024-03-01;""4th""", found(3))
    End Sub

    <Theory>
    <InlineData("pgodbc")>
    <InlineData("mynet")>
    Public Sub DeleteRemovesTheRowsByTheirKey(ByVal connection As String)
        Dim folder = NewFolder()
        Dim table = "csvsql_del_" & connection
        CreateTableWithRows(folder, connection, table)

        ' The names x and y match no stored name, yet rows 1 and 3 are deleted: the statements
        ' pick rows by the key id.
        File.WriteAllText(Path.Combine(folder, "delete.csv"), "id,name" & vbLf & "1,x" & vbLf & "3,y" & vbLf)
        Ok(folder, "delete", connection, "delete.csv", "delete.sql", "/table=" & table)
        ' Two data rows give two DELETE lines.
        Assert.Equal(2, Lines(File.ReadAllText(Path.Combine(folder, "delete.sql"))).Length)
        Ok(folder, "execute", connection, "delete.sql")
        ' Only the first field of each line, the id, is compared; 2, 4 and 5 remain.
        Assert.Equal({"2", "4", "5"}, Rows(folder, connection, table).Select(Function(r) r.Split(";"c)(0)))
    End Sub

    <Theory>
    <InlineData("pgnet")>
    <InlineData("mynet")>
    Public Sub MergeUpdatesExistingRowsAndInsertsNewOnes(ByVal connection As String)
        Dim folder = NewFolder()
        Dim table = "csvsql_mrg_" & connection
        CreateTableWithRows(folder, connection, table)

        ' Id 2 exists and id 9 does not, so one row is updated and one inserted. note is not in
        ' the CSV and comes from /set, and /insertIdentity lets the new row keep id 9 instead of
        ' the next identity value.
        File.WriteAllText(Path.Combine(folder, "merge.csv"), "id,name,amount,created" & vbLf & "2,Smithers,1,2024-05-05" & vbLf & "9,New,2,2024-06-06" & vbLf)
        Ok(folder, "merge", connection, "merge.csv", "merge.sql", "/table=" & table, "/insertIdentity", "/set=note=merged")
        Ok(folder, "execute", connection, "merge.sql")
        Dim found = Rows(folder, connection, table)
        ' The five inserted rows plus id 9 make 6, and found(5) is id 9, the last in id order.
        Assert.Equal(6, found.Length)
        Assert.Equal("2;""Smithers"";1.00;2024-05-05;""merged""", found(1))
        Assert.Equal("9;""New"";2.00;2024-06-06;""merged""", found(5))

        ' Run again, the merge changes nothing.
        Ok(folder, "execute", connection, "merge.sql")
        ' A second run must leave the rows as they were. Id 9 now exists, so the merge must update
        ' it with the same values, and no duplicate key error may stop execute.
        Assert.Equal(found, Rows(folder, connection, table))

        ' PostgreSQL casts the inserted values to the column types, and a timestamp(3) and a char(3)
        ' value stay whole.
        If IsPg(connection) Then
            ' This table has no identity key, so the merge writes id from the CSV without
            ' /insertIdentity.
            Ok(folder, "execute", connection, "DROP TABLE IF EXISTS " & table & "_t; CREATE TABLE " & table & "_t (id int PRIMARY KEY, at timestamp(3), c char(3))")
            File.WriteAllText(Path.Combine(folder, "t.csv"), "id,at,c" & vbLf & "1,2024-01-02 03:04:05.123,xyz" & vbLf)
            Ok(folder, "merge", connection, "t.csv", "t.sql", "/table=" & table & "_t")
            Ok(folder, "execute", connection, "t.sql")
            ' at::text gives the server's own text for the timestamp, so the .123 milliseconds are
            ' compared exactly, with no date format applied by the job.
            Assert.Contains("1;""2024-01-02 03:04:05.123"";""xyz""", Ok(folder, "execute", connection, "SELECT id, at::text AS at, c FROM " & table & "_t", "/asCsv"))
        End If
    End Sub

    <Theory>
    <InlineData("pgnet")>
    <InlineData("mynet")>
    <InlineData("myodbc")>
    Public Sub ProcedureAndFunctionAreCalledOncePerRow(ByVal connection As String)
        Dim folder = NewFolder()
        Dim table = "csvsql_prc_" & connection
        CreateTable(folder, connection, table)
        If IsPg(connection) Then
            Ok(folder, "execute", connection,
               "CREATE OR REPLACE PROCEDURE " & table & "_add(p_name varchar, p_amount numeric, p_created date) LANGUAGE sql AS $$ " &
               "INSERT INTO " & table & " (name, amount, created) VALUES (p_name, p_amount, p_created); $$;" &
               "CREATE OR REPLACE FUNCTION " & table & "_len(p_name varchar, p_amount numeric, p_created date) RETURNS integer " &
               "AS $$ SELECT length(p_name) $$ LANGUAGE sql;")
        Else
            ' Each routine is dropped first so the test can run again. The _out procedure has
            ' INOUT and OUT parameters and an enum whose values hold a comma, so its parameter
            ' list text cannot simply be split at commas.
            Ok(folder, "execute", connection,
               "DROP PROCEDURE IF EXISTS " & table & "_add; DROP FUNCTION IF EXISTS " & table & "_len; DROP PROCEDURE IF EXISTS " & table & "_out;" &
               "CREATE PROCEDURE " & table & "_out(INOUT p_created date, OUT p_id int, p_name enum('a','b,c')) SELECT 1;" &
               "CREATE PROCEDURE " & table & "_add(IN p_name varchar(50), IN p_amount decimal(10,2), IN p_created date) " &
               "INSERT INTO " & table & " (name, amount, created) VALUES (p_name, p_amount, p_created);" &
               "CREATE FUNCTION " & table & "_len(p_name varchar(50), p_amount decimal(10,2), p_created date) RETURNS int DETERMINISTIC RETURN char_length(p_name);")
        End If
        ' The CSV columns are in a different order from the parameters, yet the CALLs below list
        ' p_name, p_amount, p_created, so values are matched by name. The second row's amount is
        ' empty.
        File.WriteAllText(Path.Combine(folder, "args.csv"), "p_created,p_name,p_amount" & vbLf & "2024-07-01,""O'Neil, J"",1.5" & vbLf & "2024-07-02,Bob," & vbLf)

        If Not IsPg(connection) Then
            ' MySQL gives a parameter list text; its OUT and INOUT parameters are not passed.
            Assert.Equal("CALL `gsqlcmd`.`" & table & "_out` ('O''Neil, J');",
                         Lines(Ok(folder, "insert", connection, "args.csv", "/table=" & table & "_out"))(0))
        End If
        ' The PostgreSQL CALL casts each value to its parameter type and qualifies the procedure
        ' with the public schema; the MariaDB CALL qualifies it with the database and casts
        ' nothing.
        Ok(folder, "insert", connection, "args.csv", "call.sql", "/table=" & table & "_add")
        Dim calls = Lines(File.ReadAllText(Path.Combine(folder, "call.sql")))
        ' TrimStart removes a byte-order mark that the written file may begin with, so its first
        ' line compares as text.
        Assert.Equal(If(IsPg(connection),
            "CALL ""public"".""csvsql_prc_pgnet_add"" ('O''Neil, J'::character varying, 1.5::numeric, '2024-07-01'::date);",
            "CALL `gsqlcmd`.`" & table & "_add` ('O''Neil, J', 1.5, '2024-07-01');"), calls(0).TrimStart(ChrW(&HFEFF)))
        Ok(folder, "execute", connection, "call.sql")
        ' The procedures insert without id, so the identity gives 1 and 2; the second row's empty
        ' amount is stored as NULL and shows as an empty field.
        Assert.Equal({"1;""O'Neil, J"";1.50;2024-07-01;""""", "2;""Bob"";;2024-07-02;"""""}, Rows(folder, connection, table))

        Ok(folder, "insert", connection, "args.csv", "len.sql", "/table=" & table & "_len")
        ' Each call prints a result with a header. Trimming and keeping only the all-digit lines
        ' drops the headers and leaves the lengths: 9 for the first name, with its comma and
        ' space, and 3 for the second.
        Dim values = Lines(Ok(folder, "execute", connection, "len.sql")).Select(Function(line) line.Trim())
        Assert.Equal({"9", "3"}, values.Where(Function(v) v.All(AddressOf Char.IsDigit)))
    End Sub

    <Theory>
    <InlineData("pgnet")>
    <InlineData("mynet")>
    Public Sub SqlCodeFileTakesRowValuesAndSetValues(ByVal connection As String)
        Dim folder = NewFolder()
        Dim table = "csvsql_code_" & connection
        CreateTable(folder, connection, table)
        ' The template uses :id, :name, :note and :day. :day is no CSV column and comes from /set,
        ' while the CSV's amount and created are not referenced.
        File.WriteAllText(Path.Combine(folder, "code.sql"), "INSERT INTO " & table & " (id, name, note, created)" & vbLf & "VALUES (:id, :name, :note, :day)")

        ' Because a file name is given to /table, the job fills code.sql once per CSV row instead
        ' of reading a table's metadata.
        Ok(folder, "insert", connection, "data.csv", "out.sql", "/table=code.sql", "/set=day=2020-02-02")
        Dim sql = Lines(File.ReadAllText(Path.Combine(folder, "out.sql")))
        ' The template has two lines, so 5 rows give 10. sql(3) is the VALUES line of row 2, where
        ' the empty note becomes NULL and day is written as quoted text.
        Assert.Equal(10, sql.Length)
        Assert.Equal("VALUES (2, 'Smith', NULL, '2020-02-02');", sql(3))
        Ok(folder, "execute", connection, "out.sql")
        ' id comes from the CSV here, and amount is not in the template, so the first row reads
        ' back with an empty amount and the day set by /set.
        Assert.Equal("1;""O'Brien, Pat"";;2020-02-02;""first""", Rows(folder, connection, table)(0))
    End Sub

    <Theory>
    <InlineData("pgnet", "INSERT INTO ""csvsql_fmt_pgnet"" (""id"", ""name"", ""amount"", ""created"", ""note"", ""stamp"") VALUES ")>
    <InlineData("mynet", "insert into `csvsql_fmt_mynet` (`id`, `name`, `amount`, `created`, `note`, `stamp`) values ")>
    Public Sub ValuesAreFormattedByColumnType(ByVal connection As String, ByVal start As String)
        Dim folder = NewFolder()
        Dim table = "csvsql_fmt_" & connection
        If IsPg(connection) Then
            ' The id has no identity, so the insert writes the CSV's 7 and 8, which is why id
            ' heads the expected column list.
            Ok(folder, "execute", connection, "DROP TABLE IF EXISTS " & table & "; CREATE TABLE " & table &
               " (id integer PRIMARY KEY, name varchar(50) NOT NULL, amount numeric(10,2), created date, note text, stamp timestamp)")
        Else
            Ok(folder, "execute", connection, "DROP TABLE IF EXISTS " & table & "; CREATE TABLE " & table &
               " (id int PRIMARY KEY, name varchar(50) NOT NULL, amount decimal(10,2), created date, note text, stamp datetime)")
        End If
        File.WriteAllText(Path.Combine(folder, "f.csv"),
            "id;name;amount;created;note;stamp" & vbLf &
            "7;It's \ ok;1234.5;01/15/2024;;2024-01-15 10:30:00" & vbLf &
            "8;;-0.001;02/29/2024;x;" & vbLf)

        ' /inputSeparator; dates read as M/d/yyyy are written as the column type's literal; an empty
        ' cell of a not-null text column gives '', of a nullable one NULL with /insertNulls.
        Dim sql = Lines(Ok(folder, "insert", connection, "f.csv", "/table=" & table, "/inputSeparator=;", "/insertNulls"))
        ' With PostgreSQL's default standard strings a backslash stays single in a literal;
        ' MariaDB needs it doubled. The quote in It's is doubled on both.
        Dim backslash = If(IsPg(connection), "\", "\\")
        ' Row 7's stamp gets .000000 on PostgreSQL's timestamp and no fraction on MariaDB's
        ' datetime. 1234.5 and -0.001 are written as read, not rounded to the column scale.
        Assert.Equal({start & "(7, 'It''s " & backslash & " ok', 1234.5, '2024-01-15', NULL, '2024-01-15 10:30:00" & If(IsPg(connection), ".000000", "") & "');",
                      start & "(8, '', -0.001, '2024-02-29', 'x', NULL);"}, sql)
    End Sub

    <Fact>
    Public Sub TextInAGuidColumnHasItsQuotesDoubled()
        Dim folder = NewFolder()
        ' code is a uuid column, and the rows feed it a GUID and plain text.
        Ok(folder, "execute", "pgnet", "DROP TABLE IF EXISTS csvsql_guid; CREATE TABLE csvsql_guid (id integer PRIMARY KEY, code uuid)")
        File.WriteAllText(Path.Combine(folder, "g.csv"), "id,code" & vbLf & "1,6f9619ff-8b86-d011-b42d-00c04fc964ff" & vbLf & "2,Pat's code" & vbLf)
        ' Both values are quoted the same way, with the apostrophe of the text doubled; the job's
        ' output is only printed here, never run against the uuid column.
        Assert.Equal({"INSERT INTO ""csvsql_guid"" (""id"", ""code"") VALUES (1, '6f9619ff-8b86-d011-b42d-00c04fc964ff');",
                      "INSERT INTO ""csvsql_guid"" (""id"", ""code"") VALUES (2, 'Pat''s code');"}, Lines(Ok(folder, "insert", "pgnet", "g.csv", "/table=csvsql_guid")))
    End Sub

    ' Numbers in their column's own format: groups of dots or spaces, a decimal comma or dot.
    <Theory>
    <InlineData("1;1,5" & vbLf & "2;1.000" & vbLf & "3;2.000,25", "(1, 1.5)|(2, 1000)|(3, 2000.25)")>
    <InlineData("1;1 000" & vbLf & "2;2 000,5" & vbLf & "3;3,25", "(1, 1000)|(2, 2000.5)|(3, 3.25)")>
    <InlineData("1;1 000" & vbLf & "2;2 000.5" & vbLf & "3;3.25", "(1, 1000)|(2, 2000.5)|(3, 3.25)")>
    Public Sub InsertReadsNumbersInTheirColumnsFormat(ByVal rows As String, ByVal expected As String)
        Dim folder = NewFolder()
        Ok(folder, "execute", "pgnet", "DROP TABLE IF EXISTS csvsql_num; CREATE TABLE csvsql_num (id integer PRIMARY KEY, amount numeric(12,2))")
        File.WriteAllText(Path.Combine(folder, "n.csv"), "id;amount" & vbLf & rows & vbLf)
        ' Each column's format comes from all of its values. In the first case 2.000,25 shows the
        ' dot as group and the comma as decimal, so 1.000 reads as 1000 and 1,5 as 1.5. In the
        ' second, 2 000,5 makes the comma decimal, so 3,25 gives 3.25.
        Assert.Equal(expected.Split("|"c).Select(Function(v) "INSERT INTO ""csvsql_num"" (""id"", ""amount"") VALUES " & v & ";"),
                     Lines(Ok(folder, "insert", "pgnet", "n.csv", "/table=csvsql_num")))
    End Sub

    <Theory>
    <InlineData("", "The /table option is required.")>
    <InlineData("/table=csvsql_no_such_table", "Database object csvsql_no_such_table does not exist.")>
    Public Sub TableMissingOrUnknownExitsWithThree(ByVal tableOption As String, ByVal message As String)
        Dim folder = NewFolder()
        Dim args As New List(Of String) From {"insert", "pgnet", "data.csv"}
        If tableOption <> "" Then args.Add(tableOption)
        Dim result = Program.Run(folder, args.ToArray())
        ' Both cases exit with 3, and the output is the message alone, compared after trimming.
        Assert.Equal(3, result.ExitCode)
        Assert.Equal(message, result.Output.Trim())
    End Sub

    <Fact>
    Public Sub MoreThan500RowsNeedTheEnterpriseEdition()
        Dim folder = NewFolder()
        Dim table = "csvsql_lic"
        Ok(folder, "execute", "pgnet", "DROP TABLE IF EXISTS " & table & "; CREATE TABLE " & table & " (id integer PRIMARY KEY, name text)")
        Dim csv As New StringBuilder("id,name" & vbLf)
        ' 499 data rows: the file has 500 lines with the names row, which still passes. The second
        ' file adds two rows and has 502 lines.
        For i = 1 To 499
            csv.Append(i).Append(",n").Append(i).Append(vbLf)
        Next
        File.WriteAllText(Path.Combine(folder, "499.csv"), csv.ToString())
        File.WriteAllText(Path.Combine(folder, "501.csv"), csv.ToString() & "500,n500" & vbLf & "501,n501" & vbLf)

        ' The names row counts towards the limit.
        Assert.Equal(499, Lines(Ok(folder, "insert", "pgnet", "499.csv", "/table=" & table)).Length)
        ' Past the limit the job exits with 3 and prints only the message.
        Dim result = Program.Run(folder, "insert", "pgnet", "501.csv", "/table=" & table)
        Assert.Equal(3, result.ExitCode)
        Assert.Equal("Processing more than 500 rows requires the Enterprise Edition.", result.Output.Trim())
    End Sub

    <Theory>
    <InlineData("pgnet")>
    <InlineData("mynet")>
    Public Sub MergeLeavesOutTheNullOfANotNullColumn(ByVal connection As String)
        Dim folder = NewFolder()
        Dim table = "csvsql_mnn_" & connection
        ' qty is NOT NULL with a default of 0, which makes an empty cell a problem for a plain
        ' insert.
        Ok(folder, "execute", connection, "DROP TABLE IF EXISTS " & table & "; CREATE TABLE " & table & " (id int PRIMARY KEY, qty int NOT NULL DEFAULT 0)")

        ' Row 2 has nothing to update, and its insert leaves qty to the default.
        File.WriteAllText(Path.Combine(folder, "merge.csv"), "id,qty" & vbLf & "1,5" & vbLf & "2," & vbLf)
        Ok(folder, "merge", connection, "merge.csv", "merge.sql", "/table=" & table)
        Ok(folder, "execute", connection, "merge.sql")
        ' Row 1 is inserted with 5. Row 2 stores the default 0 because its empty qty is left out
        ' and no NULL reaches the NOT NULL column.
        Assert.Equal({"1;5", "2;0"}, Lines(Ok(folder, "execute", connection, "SELECT id, qty FROM " & table & " ORDER BY id", "/asCsv")).Skip(1))
    End Sub

    <Theory>
    <InlineData("mynet")>
    Public Sub DeleteTakesTheKeyFromSet(ByVal connection As String)
        Dim folder = NewFolder()
        Dim table = "csvsql_dset_" & connection
        CreateTableWithRows(folder, connection, table)

        ' name.csv has no id column, and /set=id=2 supplies the key for its one row.
        File.WriteAllText(Path.Combine(folder, "name.csv"), "name" & vbLf & "Smith" & vbLf)
        Ok(folder, "delete", connection, "name.csv", "delete.sql", "/table=" & table, "/set=id=2")
        Ok(folder, "execute", connection, "delete.sql")
        Assert.Equal({"1", "3", "4", "5"}, Rows(folder, connection, table).Select(Function(r) r.Split(";"c)(0)))
    End Sub

    <Theory>
    <InlineData("pgnet")>
    Public Sub SqlCodeReplacesAParameterOnlyAsAWholeName(ByVal connection As String)
        Dim folder = NewFolder()
        ' :n is a prefix of :name, so the job must fill :name from the CSV and not replace its
        ' first two characters with 'x'.
        File.WriteAllText(Path.Combine(folder, "prefix.sql"), "SELECT :name, :n;")
        Dim sql = Lines(Ok(folder, "insert", connection, "data.csv", "/table=prefix.sql", "/set=n=x"))
        ' sql(1) is the statement for the second CSV row, whose name is Smith.
        Assert.Equal("SELECT 'Smith', 'x';", sql(1))
    End Sub

End Class
