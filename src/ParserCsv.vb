' Parses delimited text into a two-dimensional object array indexed (column, row), whose row 0
' holds the column names. Shared helpers detect the column separator from the first line and fix
' the string delimiter as the double quote. ReadData passes both to CsvReader and walks its stream
' of states, first collecting header names up to the first RowEnd and then filling data rows. A
' leading _RowNum column is added and numbered from 0 unless the header already starts with one.
' Instances keep an optional InputSeparator from the parser parameters and an Unquote flag, and
' ParseText hands both to ReadData.
Option Strict On
Option Explicit On

''' <summary>Represents CSV parser.</summary>
Public Class ParserCsv
  Implements IParser
  ' Methods.
  Public Shared Function HasRowNum(ByVal text As String) As Boolean
    If String.IsNullOrEmpty(text) Then Return False
    Dim s As String
    ' Only the first 15 characters are examined, trimmed and stripped of double quotes, so a
    ' quoted header such as "_RowNum","a" still matches.
    s = text.Substring(0, If(text.Length > 15, 15, text.Length)).Trim.Replace("""", "")
    Return s.StartsWith("_RowNum", StringComparison.OrdinalIgnoreCase)
  End Function
  ''' <summary>
  ''' Unquote starts True, and a supplied InputSeparator is stored so that ReadData skips separator
  ''' detection.
  ''' </summary>
  Friend Sub New(ByVal parserParameters As IDictionary(Of String, Object))
    MyBase.New()
    Me.Unquote = True
    If parserParameters IsNot Nothing AndAlso parserParameters.ContainsKey("InputSeparator") Then InputSeparator = CStr(parserParameters("InputSeparator"))
  End Sub
  Friend Shared Function IsCSV(text As String, parserParameters As IDictionary(Of String, Object)) As Boolean
    If String.IsNullOrEmpty(text) Then Return False
    ' With an explicit separator, any non-empty text counts as CSV; otherwise detection must find
    ' a separator.
    If parserParameters IsNot Nothing AndAlso parserParameters.ContainsKey("InputSeparator") Then Return True
    Return GetColumnSeparator(text) <> vbNullChar
  End Function
  Public Shared Function GetColumnSeparator(ByVal text As String) As String
    If String.IsNullOrEmpty(text) Then Return Nothing
    Dim commaPairCount, commaCount, semicolonCount, tabCount As Integer, index As Integer, firstLine As String
    ' Only the first line decides; CR or LF ends it, and text with neither is used whole.
    index = text.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf})
    firstLine = If(index < 0, text, text.Substring(0, index))
    ' Each count is the number of characters removed, so commaPairCount counts two per
    ' comma pair. For example, "a,,b,,c" gives commaPairCount=4 and commaCount=4.
    commaPairCount = firstLine.Length - firstLine.Replace(",,", "").Length
    ' A pair is chosen only when every comma sits in a pair: ",,," leaves one comma after removing
    ' ",,", which gives commaPairCount=2 against commaCount=3, so the result is ",".
    commaCount = firstLine.Length - firstLine.Replace(",", "").Length
    semicolonCount = firstLine.Length - firstLine.Replace(";", "").Length
    tabCount = firstLine.Length - firstLine.Replace(vbTab, "").Length
    ' Test comma-comma separator (numerous fields without data in csv file).
    If commaPairCount > 0 AndAlso commaPairCount = commaCount AndAlso commaCount > tabCount AndAlso commaCount > semicolonCount Then Return ",,"
    ' Test semicolon separator.
    If semicolonCount > commaCount AndAlso semicolonCount > tabCount Then Return ";"
    ' Test comma separator.
    If commaCount > semicolonCount AndAlso commaCount > tabCount Then Return ","
    ' Test tab separator.
    If tabCount > semicolonCount AndAlso tabCount > commaCount Then Return vbTab
    ' Ties fall through to here, where any semicolon wins. For example, "a,b;c" gives
    ' commaCount=1 and semicolonCount=1, so ";".
    If semicolonCount > 0 Then Return ";"
    ' vbNullChar, not Nothing, signals that no separator was found, and IsCSV tests for it. A
    ' tab-comma tie with no semicolon, such as "a<tab>b,c", ends here.
    Return vbNullChar
  End Function
  Public Shared Function GetLineSeparator(ByVal text As String) As String
    If String.IsNullOrEmpty(text) Then Return Nothing
    ' CRLF is tried before CR and LF so that a Windows line end is not reported as a lone CR; a
    ' match at index 0 is skipped because the test is > 0.
    For Each s As String In New String() {vbCrLf, vbCr, vbLf}
      If text.IndexOf(s, StringComparison.Ordinal) > 0 Then Return s
    Next
    Return Nothing
  End Function
  Public Shared Function GetStringDelimiter(ByVal text As String, ByVal columnSeparator As String) As Char
    ' The double quote is returned whatever the text or separator.
    If String.IsNullOrEmpty(text) Then Return ControlChars.Quote
    Return ControlChars.Quote
  End Function
  Friend Sub ParseText(ByVal text As String, ByRef arr(,) As Object, ByRef nextUrl As String) Implements IParser.ParseText
    ' An empty InputSeparator makes ReadData detect the separator itself.
    ReadData(text, Me.InputSeparator, arr, Me.Unquote)
    nextUrl = Nothing
  End Sub
  Friend Shared Sub ReadData(ByVal text As String, ByVal separator As String, ByRef arr(,) As Object, ByVal unquote As Boolean)
    ' Empty text yields a Nothing array rather than an empty one.
    If String.IsNullOrEmpty(text) Then arr = Nothing : Exit Sub
    Dim i, j, k, rowNumColumn As Integer
    Dim fieldSeparator As String, stringDelimiter As Char
    Dim columnName As String
    ' A detected separator may be ",," or vbNullChar, and either is handed to CsvReader as is.
    fieldSeparator = If(String.IsNullOrEmpty(separator), GetColumnSeparator(text), separator)
    stringDelimiter = GetStringDelimiter(text, fieldSeparator)
    Dim columnNames As New List(Of String)
    Dim field As String = Nothing
    ' Get column names.
    Dim reader As New CsvReader(text, fieldSeparator, stringDelimiter)
    ' The header loop stops at the first RowEnd, so only the first row supplies column names, and
    ' state is left at RowEnd when the data loop starts.
    Dim state As CsvReaderState = reader.ReadNext()
    While state <> CsvReaderState.RowEnd
      Select Case state
        Case CsvReaderState.ColumnEnd ' Get column.
          If unquote Then reader.GetUnquotedValue(field) Else reader.GetValue(field)
          columnNames.Add(field)
      End Select
      state = reader.ReadNext()
    End While
    ' Set "_RowNum" column status.
    rowNumColumn = If(String.Equals(columnNames(0), "_RowNum", StringComparison.OrdinalIgnoreCase), 0, 1)
    ' Create array and get data.
    Dim rowCount As Integer = CsvReader.GetRowCount(text, stringDelimiter)
    ' Row 0 holds the names and each RowStart advances the row index, so rowCount has to cover the
    ' header plus the data rows; cells left by short rows stay Nothing.
    ReDim arr(columnNames.Count + rowNumColumn - 1, rowCount - 1)
    i = 0
    ' j starts one before the first data column, so its first increment lands on column 0 when the
    ' header has _RowNum and on column 1 otherwise.
    j = rowNumColumn - 1
    If rowNumColumn = 1 Then arr(0, 0) = "_RowNum"
    For Each columnName In columnNames
      j += 1
      arr(j, i) = columnName
    Next
    ' Fields past k are joined into column k; for example, header a,b gains _RowNum so k=2, and
    ' row 1,2,3 stores "2,3" in column 2.
    k = arr.GetUpperBound(0)
    While state <> CsvReaderState.FileEnd
      Select Case state
        Case CsvReaderState.ColumnEnd
          j += 1
          If unquote Then reader.GetUnquotedValue(field) Else reader.GetValue(field)
          If j <= k Then
            arr(j, i) = field
          Else
            ' columns with fieldSeparator in data.
            arr(k, i) = CStr(arr(k, i)) + fieldSeparator + field
          End If
        Case CsvReaderState.RowStart
          i += 1
          j = rowNumColumn - 1
          ' Generated row numbers are Integers counting data rows from 0: the first data row has
          ' i=1 and gets 0.
          If rowNumColumn = 1 Then arr(0, i) = i - 1
      End Select
      state = reader.ReadNext()
    End While
  End Sub
  Friend Sub GetNextUrl(ByVal text As String, ByRef nextUrl As String) Implements IParser.GetNextUrl
    ' nextUrl is always cleared.
    nextUrl = Nothing
  End Sub
  ' Properties.
  Public Property Unquote As Boolean
  ''' <summary>
  ''' Set only by the constructor; Nothing or empty means the separator is detected from the text.
  ''' </summary>
  Private Property InputSeparator As String
End Class
