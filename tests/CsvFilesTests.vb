Imports System.Text

''' <summary>
''' The jobs that turn a CSV file into scripts: fmt, ini, create, bulk, ace and fmt+.
''' </summary>
Public Class CsvFilesTests

    ' Integers, decimals, dates, text with quotes and separators, an empty cell and a column of
    ' duplicates.
    Private Const Sample As String =
        "id,price,day,name,note,cat" & vbCrLf &
        "1,10.5,2023-01-15,""Smith, John"",""He said """"hi"""""",A" & vbCrLf &
        "2,20.25,2023-02-20,Jane,,A" & vbCrLf &
        "3,30,2023-03-25,""Bob"",plain,B" & vbCrLf

    ''' <summary>A new folder holding the CSV file.</summary>
    Private Shared Function WithCsv(ByVal fileName As String, ByVal text As String, Optional ByVal encoding As Encoding = Nothing) As String
        Dim folder = Program.NewFolder()
        ' Without an encoding the file is written as UTF-8 without a byte order mark.
        File.WriteAllText(Path.Combine(folder, fileName), text, If(encoding, New UTF8Encoding(False)))
        Return folder
    End Function

    Private Shared Function RunOk(ByVal folder As String, ParamArray args() As String) As String
        Dim result = Program.Run(folder, args)
        ' The output is passed as the assertion message, so a failing run shows what it printed.
        Assert.True(result.ExitCode = 0, result.Output)
        Return result.Output
    End Function

#Region "Jobs"

    <Fact>
    Public Sub FmtWritesAFieldPerColumn()
        Dim folder = WithCsv("data.csv", Sample)
        Dim output = RunOk(folder, "fmt", "data.csv", "data.fmt")
        ' With an output file given, fmt prints nothing.
        Assert.Equal("", output)
        Dim lines = File.ReadAllLines(Path.Combine(folder, "data.fmt"))
        Assert.Equal({"9.0", "6"}, lines.Take(2))
        Assert.Matches("^1\s+SQLCHAR\s+0\s+255\s+"",""\s+1\s+""id""", lines(2))
        Assert.Matches("^6\s+SQLCHAR\s+0\s+255\s+""\\r\\n""\s+6\s+""cat""", lines(7))
    End Sub

    <Fact>
    Public Sub IniWritesTheSchemaSection()
        Dim output = RunOk(WithCsv("data.csv", Sample), "ini", "data.csv")
        ' Carriage returns are removed first, so the check holds whatever line endings are
        ' written.
        Assert.StartsWith("[data.csv]" & vbLf & "ColNameHeader=True" & vbLf & "Format=Delimited(,)", output.Replace(vbCr, ""))
        Assert.Contains("Col3=""day"" Char Width 255", output)
        Assert.Contains("Col6=""cat"" Char Width 255", output)
    End Sub

    <Theory>
    <InlineData("/mssql", "CREATE TABLE [dbo].[t] (|    [id] int IDENTITY(1,1) NOT NULL,|    [price] float NULL,|    [day] datetime NULL,|  CONSTRAINT [PK_t_dbo] PRIMARY KEY CLUSTERED (")>
    <InlineData("/mysql", "CREATE TABLE `dbo`.`t` (|    `id` int NOT NULL AUTO_INCREMENT,|    `day` datetime,|  PRIMARY KEY (`id`)")>
    <InlineData("/oracle", "CREATE TABLE ""dbo"".""t"" (|    ""price"" BINARY_FLOAT,|CREATE SEQUENCE ""dbo"".""SQ_t_id""")>
    <InlineData("/sqlce", "CREATE TABLE [t](|    [id] int IDENTITY(0,1) NOT NULL,")>
    Public Sub CreateWritesTheTableOfEachServer(ByVal server As String, ByVal expected As String)
        Dim output = RunOk(WithCsv("data.csv", Sample), "create", "data.csv", "/table=dbo.t", server)
        ' The expected text is split at "|" and each part is checked on its own, so the order
        ' between parts is not tested.
        For Each line In expected.Split("|"c)
            Assert.Contains(line, output)
        Next
    End Sub

    ' A file of one column has no separator: each line is a row, and the last may have no break.
    <Theory>
    <InlineData("id" & vbCrLf & "5" & vbCrLf & "6", "[id] int IDENTITY(1,1) NOT NULL,")>
    <InlineData("id", "[id] nvarchar(255) NOT NULL,")>
    Public Sub CreateReadsAFileOfOneColumn(ByVal text As String, ByVal expected As String)
        ' With the rows 5 and 6, id is a unique integer and becomes the identity key. With only a
        ' header it is a text key that is NOT NULL.
        Dim output = RunOk(WithCsv("data.csv", text), "create", "data.csv", "/table=t")
        Assert.Contains(expected, output)
        ' Since id is the key, no extra [ID] identity column is added.
        Assert.DoesNotContain("[ID]", output)
    End Sub

    ' A separator of two characters, empty fields beside it and a lone quote in a field keep each
    ' value in its own column, and a closing bracket in a name is doubled.
    <Theory>
    <InlineData("id||name||n" & vbCrLf & "1||||5" & vbCrLf, "||", "[n] int NULL,")>
    <InlineData("id,name" & vbCrLf & "1,""" & vbCrLf, ",", "[name] nvarchar(255) NULL,")>
    <InlineData("id,a]b" & vbCrLf & "1,x" & vbCrLf, ",", "[a]]b] nvarchar(255) NULL,")>
    Public Sub CreateWritesEachFieldAsAColumn(ByVal text As String, ByVal separator As String, ByVal expected As String)
        ' For "1||||5" the fields are 1, empty and 5. A lone quote still leaves "name" as a
        ' column, and "a]b" is written as [a]]b].
        Dim output = RunOk(WithCsv("data.csv", text), "create", "data.csv", "/table=t", "/inputSeparator=" & separator)
        Assert.Contains(expected, output)
    End Sub

    <Fact>
    Public Sub BulkInsertsThroughTheFormatFile()
        Dim folder = WithCsv("data.csv", Sample)
        ' /insertIdentity wraps the insert in IDENTITY_INSERT ON and OFF. The paths are absolute,
        ' and FIRSTROW = 2 skips the header row.
        Dim output = RunOk(folder, "bulk", "data.csv", "/table=dbo.t", "/insertIdentity").Replace(vbCr, "")
        Assert.StartsWith("SET IDENTITY_INSERT dbo.t ON;" & vbLf & "INSERT INTO dbo.t" & vbLf & "    ( [id]" & vbLf & "    , [price]", output)
        Assert.Contains("BULK '" & Path.Combine(folder, "data.csv") & "'," & vbLf &
                        "            FORMATFILE = '" & Path.Combine(folder, "data.fmt") & "'," & vbLf &
                        "            CODEPAGE = '65001'," & vbLf & "            FIRSTROW = 2) t", output)
        Assert.EndsWith("SET IDENTITY_INSERT dbo.t OFF;" & vbLf, output)
    End Sub

    <Fact>
    Public Sub AceSelectsThroughTheTextDriver()
        Dim folder = WithCsv("data.csv", Sample)
        Dim output = RunOk(folder, "ace", "data.csv").Replace(vbCr, "")
        Assert.StartsWith("SELECT" & vbLf & "    t.[id]", output)
        Assert.Contains("OPENROWSET('MICROSOFT.ACE.OLEDB.12.0'," & vbLf &
                        "            'Text;Database=" & folder & ";HDR=Yes;Format=Delimited(,)'," & vbLf &
                        "            'SELECT * FROM [data.csv]') t", output)
        ' Without /table the ace job gives only the SELECT.
        Assert.DoesNotContain("INSERT", output)
    End Sub

    ' A closing bracket in a column name is doubled, and so is an apostrophe in the path.
    <Theory>
    <InlineData("bulk")>
    <InlineData("ace")>
    Public Sub BulkAndAceQuoteNamesAndPaths(ByVal job As String)
        ' The folder name holds an apostrophe so that the path has to be escaped inside the SQL
        ' literal.
        Dim folder = Path.Combine(Program.NewFolder(), "it's")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "data.csv"), "id,a]b" & vbLf & "1,x" & vbLf)
        Dim output = RunOk(folder, job, "data.csv", "/table=t")
        Assert.Contains("    , [a]]b]", output)
        Assert.Contains("[a]]b] AS [a]]b]", output)
        ' The apostrophe is doubled in the quoted path, and no undoubled copy remains in the
        ' output.
        Assert.Contains("/it''s", output)
        Assert.DoesNotContain("it's", output)
    End Sub

    <Fact>
    Public Sub FmtPlusWritesTheScriptsBesideTheCsvAndKeepsTheFmt()
        Dim folder = WithCsv("data.csv", Sample)
        RunOk(folder, "fmt+", "data.csv", "/table=dbo.t")
        ' fmt+ writes these seven files beside the CSV file.
        For Each ext In {".fmt", ".ini", ".create.sql", ".select.bulk.sql", ".select.ace.sql", ".insert.bulk.sql", ".insert.ace.sql"}
            Assert.True(File.Exists(Path.Combine(folder, "data" & ext)), ext)
        Next
        Assert.Contains("CREATE TABLE [dbo].[t] (", File.ReadAllText(Path.Combine(folder, "data.create.sql")))

        ' The .fmt is kept and the other files read their column names from it.
        Dim fmtFile = Path.Combine(folder, "data.fmt")
        ' The column name in the kept .fmt is changed, and a second run in another folder must
        ' take its names from that file rather than from the CSV header.
        File.WriteAllText(fmtFile, File.ReadAllText(fmtFile).Replace("""cat""", """category"""))
        Dim other = WithCsv("data.csv", Sample)
        File.Copy(fmtFile, Path.Combine(other, "data.fmt"))
        RunOk(other, "fmt+", "data.csv", "/pgsql")
        Assert.Contains("""category""", File.ReadAllText(Path.Combine(other, "data.fmt")))
        Assert.Contains("Col6=""category""", File.ReadAllText(Path.Combine(other, "data.ini")))
        ' Without /table the PostgreSQL table takes the bare file name and uses IF NOT EXISTS.
        Assert.Contains("CREATE TABLE IF NOT EXISTS ""data"" (", File.ReadAllText(Path.Combine(other, "data.create.sql")))
        ' With /pgsql the .select.bulk.sql file is not written.
        Assert.False(File.Exists(Path.Combine(other, "data.select.bulk.sql")))
    End Sub

#End Region

#Region "Rules"

    <Fact>
    Public Sub CreateFindsTypesAndKeyFromTheData()
        ' The id values 1 to 3 are unique integers, so id is the identity key. Mixed 10.5 and 30
        ' make price a float, the dates make day a datetime, and the empty note in row 2 allows
        ' NULL.
        Dim output = RunOk(WithCsv("data.csv", Sample), "create", "data.csv", "/table=dbo.t")
        Assert.Contains("[id] int IDENTITY(1,1) NOT NULL,", output)
        Assert.Contains("[price] float NULL,", output)
        Assert.Contains("[day] datetime NULL,", output)
        Assert.Contains("[name] nvarchar(255) NULL,", output)
        Assert.Contains("[note] nvarchar(255) NULL,", output)
        Assert.Contains("[cat] nvarchar(255) NULL,", output)

        ' No unique column: an identity ID comes first. A unique text column is the key, and
        ' an empty cell rules a column out.
        output = RunOk(WithCsv("d.csv", "cat,qty" & vbLf & "A,1" & vbLf & "A,1" & vbLf), "create", "d.csv", "/table=dbo.t")
        Assert.Contains("CREATE TABLE [dbo].[t] (" & vbLf & "    [ID] int IDENTITY(1,1) NOT NULL,", output.Replace(vbCr, ""))
        ' n has an empty cell and p repeats nothing but is a float, so name, the unique text
        ' column, becomes the NOT NULL key with its own ascending key entry.
        output = RunOk(WithCsv("d.csv", "n,name,p" & vbLf & "1,x,1.5" & vbLf & ",y,2.5" & vbLf), "create", "d.csv", "/table=dbo.t")
        Assert.Contains("[n] int NULL,", output)
        Assert.Contains("[name] nvarchar(255) NOT NULL,", output)
        Assert.Contains("[p] float NULL,", output)
        Assert.Contains("    [name] ASC", output)
        ' NaN and infinity after a whole number keep the column float.
        output = RunOk(WithCsv("d.csv", "id,n,m" & vbLf & "A,1,1" & vbLf & "B,NaN,Infinity" & vbLf), "create", "d.csv", "/table=dbo.t")
        Assert.Contains("[n] float NULL,", output)
        Assert.Contains("[m] float NULL,", output)
    End Sub

    <Fact>
    Public Sub CreateWithoutSchemaOrTableUsesABareName()
        Dim folder = WithCsv("data.csv", Sample)
        ' With neither /table nor a schema, the table is named after the file.
        Assert.Contains("CREATE TABLE [data] (", RunOk(folder, "create", "data.csv"))
        Dim mysql = RunOk(folder, "create", "data.csv", "/mysql", "/table=t")
        Assert.Contains("CREATE TABLE `t` (", mysql)
        ' The MySQL script marks progress with a "-- print" comment.
        Assert.Contains("-- print Table t has been created;", mysql)
        Dim oracle = RunOk(folder, "create", "data.csv", "/oracle", "/table=t")
        Assert.Contains("BEFORE INSERT ON ""t""", oracle)
        Assert.Contains("prompt Sequence SQ_t_id has been created", oracle)
        ' With no schema there is no empty quoted name such as "".
        Assert.DoesNotContain("""""", oracle)
    End Sub

    <Theory>
    <InlineData("a;b;c" & vbLf & "1;""x; y"";3" & vbLf, Nothing, ";", "b", "[c] int")>
    <InlineData("a;b;c,d" & vbLf & "1;2;x,3" & vbLf, ",", ",", "d", "[d] int")>
    <InlineData("a,b" & vbTab & "c" & vbLf & "1,2" & vbTab & "3" & vbLf, "tab", vbTab, "c", "[c] int")>
    Public Sub SeparatorsAreFoundOrGiven(ByVal text As String, ByVal given As String, ByVal separator As String, ByVal secondColumn As String, ByVal lastColumn As String)
        Dim folder = WithCsv("s.csv", text)
        Dim args As New List(Of String) From {"ini", "s.csv"}
        ' Without /inputSeparator the separator is found from the file. In the second case "," is
        ' given although ";" also appears, so "a;b;c" is one column and d is the second. In the
        ' third case "tab" stands for the tab character.
        If given IsNot Nothing Then args.Add("/inputSeparator=" & given)
        Dim ini = RunOk(folder, args.ToArray())
        Assert.Contains("Format=Delimited(" & separator & ")", ini)
        Assert.Contains("Col2=""" & secondColumn & """", ini)

        args(0) = "fmt"
        Dim fmt = RunOk(folder, args.ToArray())
        ' Each \" sequence is removed first, so the separator can be found between plain quotes.
        Assert.Contains("""" & separator & """", fmt.Replace("\""", ""))
        ' A quoted value keeps its separator, so the last column holds only numbers.
        args(0) = "create"
        ' "x; y" stays in column b, so column c holds only 3 and is int.
        Assert.Contains(lastColumn, RunOk(folder, args.ToArray()))
    End Sub

    <Fact>
    Public Sub ByteOrderMarkAndCodePagesDecodeAndEncodeNames()
        ' The UTF-8 byte order mark must not stick to the first name, so Col1 reads "id".
        Dim folder = WithCsv("bom.csv", "id,café" & vbCrLf & "1,x" & vbCrLf, New UTF8Encoding(True))
        RunOk(folder, "ini", "bom.csv", "bom.ini", "/outputCodepage=65001")
        Dim ini = File.ReadAllText(Path.Combine(folder, "bom.ini"), Encoding.UTF8)
        Assert.Contains("CharacterSet=65001", ini)
        Assert.Contains("Col1=""id""", ini)
        Assert.Contains("Col2=""café""", ini)

        ' Code page 1252 comes from the code pages provider, which has to be registered before
        ' GetEncoding can return it.
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim cp1252 = Encoding.GetEncoding(1252)
        folder = WithCsv("cp.csv", "id;café" & vbCrLf & "1;x" & vbCrLf, cp1252)
        ' The 1252 input is read and written out as UTF-8, where the é must survive.
        RunOk(folder, "create", "cp.csv", "cp.sql", "/inputCodepage=1252", "/outputCodepage=65001")
        Assert.Contains("[café] nvarchar(255)", File.ReadAllText(Path.Combine(folder, "cp.sql"), Encoding.UTF8))
        RunOk(folder, "ini", "cp.csv", "cp.ini", "/inputCodepage=1252", "/outputCodepage=1252")
        ' The raw bytes are decoded as 1252 to prove the file was written in that code page.
        Dim bytes = File.ReadAllBytes(Path.Combine(folder, "cp.ini"))
        Assert.Contains("CharacterSet=1252", cp1252.GetString(bytes))
        Assert.Contains("Col2=""café""", cp1252.GetString(bytes))
    End Sub

    <Fact>
    Public Sub HeaderOnlyCsvAndMissingFile()
        Dim folder = WithCsv("h.csv", "a,b,c" & vbCrLf)
        Dim fmt = RunOk(folder, "fmt", "h.csv")
        Assert.Contains("""a""", fmt)
        Assert.Contains("""c""", fmt)
        ' With no rows, every column may be the key and the first one is.
        Dim create = RunOk(folder, "create", "h.csv", "/table=dbo.h")
        Assert.Contains("[a] nvarchar(255) NOT NULL,", create)
        Assert.Contains("[c] nvarchar(255) NULL,", create)

        ' Every CSV job exits with 3 for a missing file and names the file in its output.
        For Each job In {"fmt", "ini", "create", "bulk", "ace", "fmt+"}
            Dim result = Program.Run(folder, job, "missing.csv")
            Assert.Equal(3, result.ExitCode)
            Assert.Contains("missing.csv", result.Output)
        Next
    End Sub

#End Region

#Region "Servers"

    Private Shared Function Client(ByVal fileName As String, ByVal args As IEnumerable(Of String)) As String
        Dim startInfo As New ProcessStartInfo(fileName)
        For Each arg In args
            startInfo.ArgumentList.Add(arg)
        Next
        ' psql reads its password from PGPASSWORD; the mysql client is given its password on the
        ' command line instead.
        startInfo.Environment("PGPASSWORD") = "gsqlcmd"
        startInfo.RedirectStandardOutput = True
        startInfo.RedirectStandardError = True
        Using process As Process = Process.Start(startInfo)
            ' Standard error is read asynchronously while standard output is read to the end, so
            ' neither pipe can fill up and block the child process.
            Dim errorTask = process.StandardError.ReadToEndAsync()
            Dim output = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Assert.True(process.ExitCode = 0, output & errorTask.Result)
            Return output.Trim()
        End Using
    End Function

    <Theory>
    <InlineData("pgsql")>
    <InlineData("mysql")>
    Public Sub CreateScriptMakesTheTableOnTheServer(ByVal server As String)
        ' The random suffix gives each run its own table, and the create job names the table after
        ' the CSV file.
        Dim table = "csvf_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim folder = WithCsv(table & ".csv", Sample)
        RunOk(folder, "create", table & ".csv", "create.sql", "/" & server)
        Dim script = Path.Combine(folder, "create.sql")
        Dim columns = String.Format("SELECT count(*) FROM information_schema.columns WHERE table_name = '{0}'", table)
        If server = "pgsql" Then
            Dim pg = {"-h", "127.0.0.1", "-p", Databases.PgPort, "-U", "gsqlcmd", "-d", "gsqlcmd", "-v", "ON_ERROR_STOP=1", "-At"}
            Client("psql", pg.Concat({"-f", script}))
            ' The sample has six columns, so the server must report 6 for the new table.
            Assert.Equal("6", Client("psql", pg.Concat({"-c", columns})))
            Client("psql", pg.Concat({"-c", "DROP TABLE " & table}))
        Else
            Dim my = {"-h", "127.0.0.1", "-P", Databases.MySqlPort, "-ugsqlcmd", "-pgsqlcmd", "gsqlcmd", "-N", "-e"}
            ' The client's source command runs the script file.
            Client("mysql", my.Concat({"source " & script}))
            Assert.Equal("6", Client("mysql", my.Concat({columns & " AND table_schema = 'gsqlcmd'"})))
            Assert.Contains("AUTO_INCREMENT", Client("mysql", my.Concat({"SHOW CREATE TABLE " & table})))
            Client("mysql", my.Concat({"DROP TABLE " & table}))
        End If
    End Sub

#End Region

End Class
