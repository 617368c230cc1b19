' Turns a delimited text file into the pieces needed to load it into SQL Server: a non-XML format
' file, a schema.ini section, and T-SQL that selects the rows through OPENROWSET, either with BULK
' and a format file or with the ACE OLEDB text provider. CsvData parses the text once, settles the
' column separator and maps each field name to its column index. The names come either from the
' header row or from a format file, which FmtReader splits into FmtField rows. MakeIni, MakeBulk
' and MakeAce each build a CsvData first and emit names in its FieldNames order. MakeFmt parses on
' its own and keeps quotes on values, so it can see which columns are quoted; both MakeFmt and
' CsvData leave data column 0 out unless ParserCsv.HasRowNum is true, so the two agree on column
' numbers.
Imports System.Text

''' <summary>
''' Holds one format file row as raw text tokens, in file order. Quoted tokens such as the name keep
''' their quotes and nothing is converted to numbers, so callers compare Size and Order with strings
''' like "0".
''' </summary>
Friend Class FmtField
    Public Number As String
    Public DataType As String
    Public PrefixLength As String
    Public Size As String
    Public Terminator As String
    Public Order As String
    Public Name As String
    Public Collation As String

    ''' <summary>
    ''' Strips one pair of surrounding double quotes, so the token "Name" (quotes included) becomes
    ''' Name. Only values longer than two characters qualify, so an empty quoted pair and a lone
    ''' quote come back unchanged, as do null and empty input.
    ''' </summary>
    Public Shared Function GetUnquotedValue(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return value
        If value.Length > 2 AndAlso value.StartsWith("""", StringComparison.Ordinal) AndAlso value.EndsWith("""", StringComparison.Ordinal) Then
            Return value.Substring(1, value.Length - 2)
        End If
        Return value
    End Function
End Class

Friend Class FmtReader
    ''' <summary>
    ''' Filled only by the constructor, with one entry per non-blank line after the first two.
    ''' </summary>
    Private _Fields As List(Of FmtField) = New List(Of FmtField)
    Public ReadOnly Property Fields() As IList(Of FmtField)
        Get
            Return _Fields
        End Get
    End Property

    ''' <summary>
    ''' Reads one token starting at position into value and moves position to the start of the next
    ''' token. Quoted tokens keep their quotes.
    ''' </summary>
    Private Shared Sub ReadField(ByVal s As String, ByRef position As Integer, ByRef value As String)
        ' When a line has fewer tokens than expected, value is left untouched, so the trailing
        ' FmtField members stay Nothing.
        If position >= s.Length Then Exit Sub
        Dim nextPosition As Integer
        If s(position) = """"c Then
            nextPosition = s.IndexOf(""""c, position + 1)
            ' A quote preceded by a backslash is escaped and does not end the token. For the
            ' terminator token "\",\"" starting at index 0, the search finds quotes at 2 and 5,
            ' both after a backslash, then 6; nextPosition becomes 7 and the token is all seven
            ' characters, quotes included.
            Do While nextPosition > 0 AndAlso s(nextPosition - 1) = "\"c
                nextPosition = s.IndexOf(""""c, nextPosition + 1)
            Loop
            nextPosition += 1
        Else
            ' An unquoted token ends at the next space, or at the end of the line if there is
            ' none.
            nextPosition = s.IndexOf(" "c, position + 1)
            If nextPosition < 0 Then nextPosition = s.Length
        End If
        value = s.Substring(position, nextPosition - position)
        ' Steps over the one separating character and then any further spaces, so the alignment
        ' padding MakeFmt writes collapses and position lands on the next token.
        position = nextPosition + 1
        Do While position < s.Length AndAlso s(position) = " "c
            position = position + 1
        Loop
    End Sub

    ''' <summary>
    ''' Reads the eight tokens of a non-XML format row in their standard order: host field number,
    ''' data type, prefix length, data length, terminator, server column order, column name and
    ''' collation.
    ''' </summary>
    Private Sub ReadLine(ByVal s As String)
        Dim field As FmtField
        Dim position As Integer = 0
        field = New FmtField
        ReadField(s, position, field.Number)
        ReadField(s, position, field.DataType)
        ReadField(s, position, field.PrefixLength)
        ReadField(s, position, field.Size)
        ReadField(s, position, field.Terminator)
        ReadField(s, position, field.Order)
        ReadField(s, position, field.Name)
        ReadField(s, position, field.Collation)
        _Fields.Add(field)
    End Sub

    ''' <summary>
    ''' An empty file name yields an empty Fields list rather than an error. A name that does not
    ''' exist throws ArgumentException.
    ''' </summary>
    Public Sub New(ByVal fileName As String, ByVal inputEncoding As Encoding)
        If String.IsNullOrEmpty(fileName) Then Exit Sub
        If Not IO.File.Exists(fileName) Then Throw New ArgumentException(String.Format(Globalization.CultureInfo.InvariantCulture, "File {0} not exists", fileName))
        Dim lines As String() = CommandLine.ReadAllLines(fileName, inputEncoding)
        ' Starts at index 2 because the first two lines hold the format version and the field
        ' count, as MakeFmt writes them. Those two lines are not read.
        For i As Integer = 2 To lines.Length - 1
            If String.IsNullOrEmpty(lines(i).Trim) Then Continue For
            ' Trimming first keeps leading indentation from turning into an empty first token.
            ReadLine(lines(i).Trim)
        Next
    End Sub
End Class

''' <summary>
''' Parsed grid plus name-to-column maps. Data is indexed (column, row) with the header in row 0,
''' and the constructor fills every collection once.
''' </summary>
Friend Class CsvData
    Private _Data As Object(,)
    Public Property Data() As Object(,)
        Get
            Return _Data
        End Get
        Set(ByVal value As Object(,))
            _Data = value
        End Set
    End Property

    Private _ColumnSeparator As String
    Public Property ColumnSeparator() As String
        Get
            Return _ColumnSeparator
        End Get
        Set(ByVal value As String)
            _ColumnSeparator = value
        End Set
    End Property

    Private _FieldNames As List(Of String) = New List(Of String)
    Public ReadOnly Property FieldNames() As IList(Of String)
        Get
            Return _FieldNames
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive, so name lookups ignore case. A repeated name keeps the column of its last
    ''' occurrence, while FieldNames lists it each time.
    ''' </summary>
    Private _FieldColumns As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Property FieldColumns() As IDictionary(Of String, Integer)
        Get
            Return _FieldColumns
        End Get
    End Property

    ''' <summary>
    ''' True for a field whose server column order is "0" in the format file, and always False when
    ''' names come from the header row. MakeBulk and MakeAce leave such fields out of the SQL.
    ''' </summary>
    Private _FieldSkipped As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
    Public ReadOnly Property FieldSkipped() As IDictionary(Of String, Boolean)
        Get
            Return _FieldSkipped
        End Get
    End Property

    Private _HasLessColumns As Boolean
    Public ReadOnly Property HasLessColumns() As Boolean
        Get
            Return _HasLessColumns
        End Get
    End Property

    Private _HasRowNum As Boolean
    Public ReadOnly Property HasRowNum() As Boolean
        Get
            Return _HasRowNum
        End Get
    End Property

    Public Sub New(ByVal csvFileName As String, ByVal fmtFileName As String, ByVal inputEncoding As Encoding, ByVal columnSeparator As String)
        Dim csv As ParserCsv
        Dim errorMessage As String = Nothing
        Dim options As Dictionary(Of String, Object)

        Dim csvText As String = CommandLine.ReadAllText(csvFileName, inputEncoding)

        ' Computed from the raw text. It decides whether a "_RowNum" header is kept and where
        ' format-file column numbering starts.
        _HasRowNum = ParserCsv.HasRowNum(csvText)

        Dim fieldName As String
        Dim column As Integer
        Dim fmt As FmtReader
        Dim fieldColumn As Integer
        Dim field As FmtField
        Dim unquotedName As String

        Data = New Object(0, 0) {}

        ' An explicit separator wins; otherwise one is detected from the text. The same value goes
        ' to the parser and is exposed for MakeIni and MakeAce.
        If Not String.IsNullOrEmpty(columnSeparator) Then
            Me.ColumnSeparator = columnSeparator
        Else
            Me.ColumnSeparator = ParserCsv.GetColumnSeparator(csvText)
        End If

        options = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        options.Add("InputSeparator", Me.ColumnSeparator)
        csv = New ParserCsv(options)
        csv.ParseText(csvText, Data, errorMessage)

        If String.IsNullOrEmpty(fmtFileName) Then
            ' Without a format file, each header cell names its own column index.
            For column = 0 To Data.GetLength(0) - 1
                fieldName = CStr(Data(column, 0))
                ' A column headed "_RowNum" is dropped when HasRowNum is false.
                If String.Equals(fieldName, "_RowNum", StringComparison.OrdinalIgnoreCase) AndAlso Not _HasRowNum Then Continue For
                _FieldNames.Add(fieldName)
                _FieldColumns(fieldName) = column
                _FieldSkipped(fieldName) = False
            Next
        Else
            fmt = New FmtReader(fmtFileName, inputEncoding)
            ' Starting one below the first index and incrementing before use puts the first mapped
            ' field on column 0 when there is a row number and on column 1 when there is not. This
            ' matches MakeFmt's first.
            fieldColumn = If(_HasRowNum, -1, 0)
            For Each field In fmt.Fields
                ' Fields of size "0", such as the FIRST_QUOTE field MakeFmt writes for a leading
                ' quote, take no data column and get no name.
                If field.Size = "0" Then
                    Continue For
                End If
                fieldColumn = fieldColumn + 1
                unquotedName = FmtField.GetUnquotedValue(field.Name)
                _FieldNames.Add(unquotedName)
                _FieldColumns(unquotedName) = fieldColumn
                ' A field with server order "0" still takes a column but is marked skipped.
                _FieldSkipped(unquotedName) = (field.Order = "0")
            Next

            ' fieldColumn now holds the highest column index the format file needs. With no
            ' row-number column and three fields it is 3, so the data needs at least 4
            ' columns.
            If Data.GetLength(0) <= fieldColumn Then
                _HasLessColumns = True
            End If
            ' The reported CSV column count subtracts one when there is no row number, making it
            ' comparable with the format file's count of named fields.
            If HasLessColumns Then Throw New InvalidOperationException(String.Format("{0} has {1} columns while {2} has {3}", csvFileName, Data.GetLength(0) - If(HasRowNum, 0, 1), fmtFileName, _FieldColumns.Count))
        End If
    End Sub

    ''' <summary>
    ''' Hands the whole grid, header row included, to DataCleaner.CleanArray.
    ''' </summary>
    Public Sub CleanData()
        DataCleaner.CleanArray(Data)
    End Sub
End Class

Public NotInheritable Class CsvToFmt
    ''' <summary>
    ''' Private so the class holds only shared methods and is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a format file from the CSV's header and quoting so OPENROWSET BULK can split rows
    ''' whose columns may be wrapped in quotes. The terminators absorb the quote characters, because
    ''' the format itself has no text qualifier.
    ''' </summary>
    Friend Shared Sub MakeFmt(ByVal srcFileName As String, ByVal outFileName As String, ByVal inputSeparator As String, ByVal inputEncoding As Encoding, ByVal outputEncoding As Encoding)
        If srcFileName Is Nothing Then Throw New ArgumentNullException("srcFileName")

        Dim options As Dictionary(Of String, Object)
        options = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        options.Add("InputSeparator", inputSeparator)
        Dim csv As ParserCsv
        csv = New ParserCsv(options)

        Dim errorMessage As String = Nothing
        Dim text As String
        text = CommandLine.ReadAllText(srcFileName, inputEncoding)
        Dim data(0, 0) As Object
        ' Keeps quotes on the parsed values so the loop below can see which columns are quoted in
        ' the data rows.
        csv.Unquote = False
        csv.ParseText(text, data, errorMessage)

        ' Column 0 is left out unless HasRowNum is true, matching the numbering CsvData uses when
        ' it reads this format back.
        Dim first As Integer = If(ParserCsv.HasRowNum(text), 0, 1)
        Dim quoted(data.GetLength(0) - 1) As Boolean
        Dim row, column As Integer
        ' The first index of data selects the column and the second the row, with row 0 as the
        ' header.
        For column = first To data.GetLength(0) - 1
            ' A column counts as quoted only if every data row value is a string wrapped in
            ' quotes; one bare value clears it. When there is only a header row, the column stays
            ' quoted.
            quoted(column) = True
            ' Header quotes are stripped because the name is written below inside quotes of its
            ' own.
            If data(column, 0) IsNot Nothing AndAlso TypeOf data(column, 0) Is String AndAlso CStr(data(column, 0)).StartsWith("""", StringComparison.Ordinal) AndAlso CStr(data(column, 0)).EndsWith("""", StringComparison.Ordinal) Then
                data(column, 0) = CStr(data(column, 0)).Substring(1, CStr(data(column, 0)).Length - 2)
            End If
            For row = 1 To data.GetLength(1) - 1
                If data(column, row) IsNot Nothing AndAlso TypeOf data(column, row) Is String AndAlso CStr(data(column, row)).StartsWith("""", StringComparison.Ordinal) AndAlso CStr(data(column, row)).EndsWith("""", StringComparison.Ordinal) Then Continue For
                quoted(column) = False
                Exit For
            Next
        Next

        Dim lineSeparator As String
        lineSeparator = ParserCsv.GetLineSeparator(text)
        Dim columnSeparator As String
        columnSeparator = If(String.IsNullOrEmpty(inputSeparator), ParserCsv.GetColumnSeparator(text), inputSeparator)
        Dim stringDelimiter As String
        ' The detected delimiter follows a backslash in each terminator, so it is written escaped
        ' inside the quoted terminator token.
        stringDelimiter = CStr(ParserCsv.GetStringDelimiter(text, columnSeparator))

        Dim sbFmt As StringBuilder
        sbFmt = New StringBuilder

        sbFmt.AppendLine("9.0")

        Dim separatorTerminator As String
        Dim closingQuoteTerminator As String
        Dim bothQuotesTerminator As String
        Dim openingQuoteTerminator As String
        ' Each field's terminator runs from the end of its value to the start of the next one.
        ' It holds the closing quote if this column is quoted, then the separator, then the
        ' opening quote if the next column is quoted. With a comma and a double quote,
        ' bothQuotesTerminator is "\",\"", which matches "," between two quoted values.
        separatorTerminator = """" + columnSeparator + """"
        ' With a comma, closingQuoteTerminator comes out as "\"," and openingQuoteTerminator as
        ' ",\"", each wrapped in the outer quotes of the token.
        closingQuoteTerminator = """\" + stringDelimiter + columnSeparator + """"
        bothQuotesTerminator = """\" + stringDelimiter + columnSeparator + "\" + stringDelimiter + """"
        openingQuoteTerminator = """" + columnSeparator + "\" + stringDelimiter + """"

        Dim fieldNumber As Integer
        Dim columnNum As Integer
        fieldNumber = 1
        columnNum = 1
        Dim terminator As String
        ' A quoted first column needs an extra leading field that consumes the opening quote: size
        ' 0, server order 0, terminated by the escaped delimiter. It adds one to the field count,
        ' so with four parsed columns and no row number the count is 4 - 1 + 1 = 4.
        If quoted(first) Then
            terminator = """\" + stringDelimiter + """"
            sbFmt.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "{0}", data.GetLength(0) - first + 1))
            sbFmt.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "{0,-2}  SQLCHAR   0  0    {2,-8}     {3,-2}  {1,-30} """"", fieldNumber, """FIRST_QUOTE""", terminator, 0))
            fieldNumber = fieldNumber + 1
        Else
            sbFmt.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "{0}", data.GetLength(0) - first))
        End If
        ' Every column except the last gets a terminator chosen from its own quoting and the next
        ' column's. The last column is written after the loop with the line terminator.
        For column = first To data.GetLength(0) - 2
            If quoted(column) AndAlso quoted(column + 1) Then
                terminator = bothQuotesTerminator
            ElseIf quoted(column) Then
                terminator = closingQuoteTerminator
            ElseIf quoted(column + 1) Then
                terminator = openingQuoteTerminator
            Else
                terminator = separatorTerminator
            End If
            ' Each row holds the field number, SQLCHAR, prefix length 0, data length 255, the
            ' terminator, the server column order, the quoted name and an empty collation. The
            ' padding only aligns the columns, and ReadField skips runs of spaces.
            sbFmt.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "{0,-2}  SQLCHAR   0  255  {2,-8}     {3,-2}  {1,-30} """"", fieldNumber, """" & CStr(data(column, 0)) & """", terminator, columnNum))
            fieldNumber = fieldNumber + 1
            ' columnNum counts only real columns, so server order starts at 1 even when
            ' FIRST_QUOTE took field number 1.
            columnNum = columnNum + 1
        Next
        Dim lineTerminator As String
        ' The row ends with a closing quote if the last column is quoted, then \r, \n or \r\n from
        ' the detected line separator; any other separator falls back to \r\n. For a quoted last
        ' column with LF endings the token is "\"\n".
        lineTerminator = """" + If(quoted(data.GetLength(0) - 1), "\""", "") + If(lineSeparator = vbCr, "\r", If(lineSeparator = vbLf, "\n", "\r\n")) + """"
        sbFmt.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "{0,-2}  SQLCHAR   0  255  {2,-8}     {3,-2}  {1,-30} """"", fieldNumber, """" & CStr(data(data.GetLength(0) - 1, 0)) & """", lineTerminator, columnNum))

        CommandLine.WriteAllText(outFileName, sbFmt.ToString, outputEncoding)
    End Sub

    ''' <summary>
    ''' Writes a schema.ini section named after the CSV file. It declares a header row, the
    ''' separator, the code page and each field as 255-wide text, in FieldNames order. Fields marked
    ''' skipped are listed too.
    ''' </summary>
    Friend Shared Sub MakeIni(ByVal srcFileName As String, ByVal outFileName As String, ByVal fmtFileName As String, ByVal inputSeparator As String, ByVal inputEncoding As Encoding, ByVal outputEncoding As Encoding)
        If srcFileName Is Nothing Then Throw New ArgumentNullException("srcFileName")
        ' When no encoding is given, CommandLine.DetectFileEncoding chooses one, with
        ' Encoding.Default as its second argument. The result also supplies the CharacterSet code
        ' page.
        If inputEncoding Is Nothing Then
            inputEncoding = CommandLine.DetectFileEncoding(srcFileName, Encoding.Default)
        End If
        Dim csvData As CsvData
        csvData = New CsvData(srcFileName, fmtFileName, inputEncoding, inputSeparator)

        Dim sb As StringBuilder = New StringBuilder
        Dim field As Integer
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "[{0}]", IO.Path.GetFileName(srcFileName)))
        sb.AppendLine("ColNameHeader=True")
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "Format=Delimited({0})", csvData.ColumnSeparator))
        sb.AppendLine("MaxScanRows=100")
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "CharacterSet={0}", inputEncoding.CodePage))
        For field = 0 To csvData.FieldNames.Count - 1
            sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "Col{0}={1} Char Width 255", field + 1, """" + csvData.FieldNames(field) + """"))
        Next field
        CommandLine.WriteAllText(outFileName, sb.ToString, outputEncoding)
    End Sub

    ''' <summary>
    ''' Emits an INSERT ... SELECT that reads the CSV through OPENROWSET BULK with a format file, or
    ''' a bare SELECT when tableName is empty. Fields marked skipped are left out of all three
    ''' column lists, which keeps the lists aligned.
    ''' </summary>
    Friend Shared Sub MakeBulk(ByVal srcFileName As String, ByVal outFileName As String, ByVal fmtFileName As String, ByVal tableName As String, ByVal insertIdentity As Boolean, ByVal inputSeparator As String, ByVal inputEncoding As Encoding, ByVal outputEncoding As Encoding)
        If srcFileName Is Nothing Then Throw New ArgumentNullException("srcFileName")
        If inputEncoding Is Nothing Then
            inputEncoding = CommandLine.DetectFileEncoding(srcFileName, Encoding.Default)
        End If
        Dim csvData As CsvData
        csvData = New CsvData(srcFileName, fmtFileName, inputEncoding, inputSeparator)

        Dim sb As StringBuilder = New StringBuilder
        Dim field As Integer
        Dim separator As String
        separator = ""

        Dim server As DbServer = Nothing
        If Not String.IsNullOrEmpty(tableName) Then
            ' The opening and closing statements come from DbServerSqlServer's
            ' InsertIdentityOnFormat and InsertIdentityOffFormat, with the table name as {0}.
            ' server is created only here, and the closing call below is guarded by the same two
            ' conditions, so it is set there.
            If insertIdentity Then
                server = New DbServerSqlServer
                sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, server.InsertIdentityOnFormat, tableName)
            End If

            sb.Append("INSERT INTO ")
            sb.AppendLine(tableName)
            separator = "( "
            For field = 0 To csvData.FieldNames.Count - 1
                If csvData.FieldSkipped(csvData.FieldNames(field)) Then Continue For
                ' Closing brackets are doubled so a name containing ] stays one bracketed
                ' identifier. The first entry gets "( " and later entries get ", ".
                sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    {1}[{0}]", csvData.FieldNames(field).Replace("]", "]]"), separator))
                separator = ", "
            Next field
            sb.AppendLine("    )")
        End If

        sb.AppendLine("SELECT")
        separator = ""
        For field = 0 To csvData.FieldNames.Count - 1
            If csvData.FieldSkipped(csvData.FieldNames(field)) Then Continue For
            sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    {1}t.[{0}]", csvData.FieldNames(field).Replace("]", "]]"), separator))
            separator = ", "
        Next field
        sb.AppendLine("FROM")
        sb.AppendLine("    (")
        sb.AppendLine("    SELECT")
        separator = ""
        For field = 0 To csvData.FieldNames.Count - 1
            If csvData.FieldSkipped(csvData.FieldNames(field)) Then Continue For
            sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "        {1}[{0}] AS [{0}]", csvData.FieldNames(field).Replace("]", "]]"), separator))
            separator = ", "
        Next field
        sb.AppendLine("    FROM")
        sb.AppendLine("        OPENROWSET(")
        ' Single quotes are doubled for the T-SQL string literal. The format file path is the
        ' CSV's full path with a .fmt extension rather than fmtFileName, so the file has to sit
        ' beside the CSV with the same base name.
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "            BULK '{0}',", IO.Path.GetFullPath(srcFileName).Replace("'", "''")))
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "            FORMATFILE = '{0}',", IO.Path.ChangeExtension(IO.Path.GetFullPath(srcFileName), ".fmt").Replace("'", "''")))
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "            CODEPAGE = '{0}',", inputEncoding.CodePage))
        ' FIRSTROW = 2 skips the header line.
        sb.AppendLine("            FIRSTROW = 2) t")
        sb.AppendLine("    ) t")

        If Not String.IsNullOrEmpty(tableName) Then
            If insertIdentity Then
                sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, server.InsertIdentityOffFormat, tableName)
            End If
        End If

        CommandLine.WriteAllText(outFileName, sb.ToString, outputEncoding)
    End Sub

    ''' <summary>
    ''' Builds the same statement as MakeBulk, but the rows come from the ACE OLEDB text provider.
    ''' The CSV's directory serves as the database and its file name as the table, with HDR=Yes and
    ''' the separator taken from CsvData.
    ''' </summary>
    Friend Shared Sub MakeAce(ByVal srcFileName As String, ByVal outFileName As String, ByVal fmtFileName As String, ByVal tableName As String, ByVal insertIdentity As Boolean, ByVal inputSeparator As String, ByVal inputEncoding As Encoding, ByVal outputEncoding As Encoding)
        If srcFileName Is Nothing Then Throw New ArgumentNullException("srcFileName")
        If inputEncoding Is Nothing Then
            inputEncoding = CommandLine.DetectFileEncoding(srcFileName, Encoding.Default)
        End If
        Dim csvData As CsvData
        csvData = New CsvData(srcFileName, fmtFileName, inputEncoding, inputSeparator)

        Dim sb As StringBuilder = New StringBuilder
        Dim field As Integer
        Dim separator As String
        separator = ""

        Dim server As DbServer = Nothing
        If Not String.IsNullOrEmpty(tableName) Then
            If insertIdentity Then
                server = New DbServerSqlServer
                sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, server.InsertIdentityOnFormat, tableName)
            End If

            sb.Append("INSERT INTO ")
            sb.AppendLine(tableName)
            separator = "( "
            For field = 0 To csvData.FieldNames.Count - 1
                If csvData.FieldSkipped(csvData.FieldNames(field)) Then Continue For
                sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    {1}[{0}]", csvData.FieldNames(field).Replace("]", "]]"), separator))
                separator = ", "
            Next field
            sb.AppendLine("    )")
        End If

        sb.AppendLine("SELECT")
        separator = ""
        For field = 0 To csvData.FieldNames.Count - 1
            If csvData.FieldSkipped(csvData.FieldNames(field)) Then Continue For
            sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    {1}t.[{0}]", csvData.FieldNames(field).Replace("]", "]]"), separator))
            separator = ", "
        Next field
        sb.AppendLine("FROM")
        sb.AppendLine("    (")
        sb.AppendLine("    SELECT")
        separator = ""
        For field = 0 To csvData.FieldNames.Count - 1
            If csvData.FieldSkipped(csvData.FieldNames(field)) Then Continue For
            sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "        {1}[{0}] AS [{0}]", csvData.FieldNames(field).Replace("]", "]]"), separator))
            separator = ", "
        Next field
        sb.AppendLine("    FROM")
        sb.AppendLine("        OPENROWSET('MICROSOFT.ACE.OLEDB.12.0',")
        ' The text provider reads column definitions from a schema.ini in that directory, which is
        ' the form MakeIni writes.
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "            'Text;Database={0};HDR=Yes;Format=Delimited({1})',", IO.Path.GetDirectoryName(IO.Path.GetFullPath(srcFileName)).Replace("'", "''"), csvData.ColumnSeparator))
        sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "            'SELECT * FROM [{0}]') t", IO.Path.GetFileName(srcFileName).Replace("'", "''")))
        sb.AppendLine("    ) t")

        If Not String.IsNullOrEmpty(tableName) Then
            If insertIdentity Then
                sb.AppendFormat(Globalization.CultureInfo.InvariantCulture, server.InsertIdentityOffFormat, tableName)
            End If
        End If

        CommandLine.WriteAllText(outFileName, sb.ToString, outputEncoding)
    End Sub
End Class
