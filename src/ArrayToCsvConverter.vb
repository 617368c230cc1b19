' Converts a two-dimensional object array, seen through an IObjectTable, into separator-delimited
' text with one line per table row. The main overload first calls GetFormats, which decides
' whether the first row is a header and classifies each column by its first non-null data value.
' It then calls GetOutputColumns to build the ordered output columns, and only after that writes
' the header line and the data lines. An output column either points at a data column index or,
' with index -1, carries a constant from the AddHeader/AddData pair. FormatValue turns each cell
' into text using the quoting, escaping and date settings held in the properties, and can clear
' DateTimeFormat for the rest of the instance's life.
Imports System.Globalization
Imports System.Text

Public Class ArrayToCsvConverter

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Used both to join output fields and to split AddHeader and AddData, so changing it also
    ''' changes how those two strings are parsed.
    ''' </summary>
    Public Property Separator As String = ";"
    ''' <summary>
    ''' When empty, strings are no longer escaped, and they are wrapped in literal double quotes
    ''' only if they contain Separator.
    ''' </summary>
    Public Property QuoteChar As String = """"
    ''' <summary>
    ''' Written before every QuoteChar found inside a string, so with both defaults a quote inside
    ''' text is doubled.
    ''' </summary>
    Public Property EscapeChar As String = """"
    ''' <summary>
    ''' Applied to DateTime cells only when non-empty; a format that throws FormatException is
    ''' cleared by FormatValue for all later calls on this instance.
    ''' </summary>
    Public Property DateTimeFormat As String = String.Empty
    ''' <summary>
    ''' AddRowNumber adds a _RowNum output column even when the data has none, while HasRowNumber
    ''' only keeps an existing _RowNum column; both matter only when no column list is used.
    ''' </summary>
    Public Property AddRowNumber As Boolean
    Public Property HasRowNumber As Boolean
    ''' <summary>
    ''' Separator-delimited names of extra output columns, with AddData holding their constant
    ''' values in the same order. Empty entries are dropped when splitting, so an empty slot shifts
    ''' later values left: AddHeader A;B;C with AddData 1;;3 gives B the value 3 and leaves C empty.
    ''' </summary>
    Public Property AddHeader As String
    Public Property AddData As String
    ''' <summary>
    ''' Suppresses only the header line; a detected header row is still skipped in the data output.
    ''' </summary>
    Public Property SkipHeaderOutput As Boolean = False

    ''' <summary>
    ''' Same conversion over an ObjectTable built from the array.
    ''' </summary>
    Public Function ConvertArrayToCsv(dataArray As Object(,), columns As IList(Of String)) As String
        Dim table As New ObjectTable(dataArray)
        Return ConvertArrayToCsv(CType(table, IObjectTable), columns)
    End Function

    ''' <summary>
    ''' Identical to the other array overload, except that the array is wrapped in
    ''' ObjectTableTransposed.
    ''' </summary>
    Public Function ConvertTransposedArrayToCsv(dataArray As Object(,), columns As IList(Of String)) As String
        Dim table As New ObjectTableTransposed(dataArray)
        Return ConvertArrayToCsv(CType(table, IObjectTable), columns)
    End Function

    ''' <summary>
    ''' Returns Nothing when data is Nothing or has a negative FirstColumn, or when a column list is
    ''' honoured but none of its names matches a header. Otherwise every line, the last included,
    ''' ends with a line break.
    ''' </summary>
    Public Function ConvertArrayToCsv(data As IObjectTable, columns As IList(Of String)) As String
        If data Is Nothing OrElse data.FirstColumn < 0 Then
            Return Nothing
        End If
        ' Both initial values are replaced by GetFormats, which resets hasHeader and reallocates
        ' the format array with one slot per column index up to LastColumn.
        Dim hasHeader As Boolean = True
        Dim columnFormats As Integer() = New Integer(data.LastColumn) {}
        GetFormats(data, hasHeader, columnFormats)
        Dim outColumns As New List(Of ColumnInfo)()
        If Not GetOutputColumns(data, columns, hasHeader, outColumns) Then
            Return Nothing
        End If

        Dim result As New StringBuilder()
        Dim dataColumn As Integer
        Dim value As Object
        ' A header name is quoted when its data column was classified as text (format 1) or when
        ' the name contains Separator, so a name never splits into two fields; index -1 columns
        ' are checked only for the separator.
        If hasHeader AndAlso Not SkipHeaderOutput Then
            For i As Integer = 0 To outColumns.Count - 1
                value = outColumns(i).Name
                dataColumn = outColumns(i).Index
                If (dataColumn >= 0 AndAlso columnFormats(dataColumn) = 1) _
                    OrElse (value IsNot Nothing AndAlso CStr(value).IndexOf(Separator, StringComparison.Ordinal) >= 0) Then
                    value = FormatValue(value, 1)
                End If
                If i > 0 Then
                    result.Append(Separator)
                End If
                result.Append(value)
            Next
            result.AppendLine()
        End If
        ' Data starts one row below FirstRow whenever a header was detected, even if
        ' SkipHeaderOutput hid it.
        For i As Integer = data.FirstRow + If(hasHeader, 1, 0) To data.LastRow
            For j As Integer = 0 To outColumns.Count - 1
                dataColumn = outColumns(j).Index
                ' A null cell becomes QuoteChar twice in a text column and stays Nothing
                ' elsewhere, which StringBuilder appends as an empty field. Index -1 columns
                ' repeat the same AddData value, or nothing, on every row.
                If dataColumn >= 0 Then
                    value = data.GetValue(i, dataColumn)
                    value = FormatValue(value, columnFormats(dataColumn))
                Else
                    value = outColumns(j).Value
                End If
                If j > 0 Then
                    result.Append(Separator)
                End If
                result.Append(value)
            Next
            result.AppendLine()
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Fills outputColumns and returns False only when an explicit column list matched no header
    ''' name. Header names match case-insensitively, and a repeated header name maps to its
    ''' rightmost column.
    ''' </summary>
    Private Function GetOutputColumns(data As IObjectTable, columns As IList(Of String), hasHeader As Boolean, outputColumns As List(Of ColumnInfo)) As Boolean
        Dim colsByName As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        If hasHeader Then
            Dim value As Object
            For i As Integer = data.FirstColumn To data.LastColumn
                value = data.GetValue(data.FirstRow, i)
                If value IsNot Nothing Then
                    colsByName(CStr(value)) = i
                End If
            Next
        End If
        ' An explicit column list is honoured only when a header was detected; otherwise the list
        ' is ignored and the default layout in the Else branch is built.
        If columns IsNot Nothing AndAlso columns.Count > 0 AndAlso hasHeader <> False Then
            Dim addHeaders As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim headerNames As String() = New String() {}
            Dim dataValues As String() = New String() {}
            If Not String.IsNullOrEmpty(AddHeader) Then
                headerNames = AddHeader.Split(New String() {Separator}, StringSplitOptions.RemoveEmptyEntries)
                If Not String.IsNullOrEmpty(AddData) Then
                    dataValues = AddData.Split(New String() {Separator}, StringSplitOptions.RemoveEmptyEntries)
                End If
                ' A name repeated in AddHeader keeps its last value, and names beyond the end of
                ' dataValues get Nothing.
                For i As Integer = 0 To headerNames.Length - 1
                    addHeaders(headerNames(i)) = If(dataValues.Length > i, dataValues(i), Nothing)
                Next
            End If

            ' Each requested name is looked up in the data first, then in AddHeader, either as
            ' given or in its QuoteChar-wrapped form. A name found nowhere still yields a column
            ' that is empty on every row. The requested order is kept, and exists records whether
            ' any name hit a data column.
            Dim exists As Boolean = False
            For i As Integer = 0 To columns.Count - 1
                Dim colInfo As New ColumnInfo()
                colInfo.Name = columns(i)
                ' column in our data array?
                If colsByName.TryGetValue(columns(i), colInfo.Index) Then
                    exists = True   ' at least one column found
                ElseIf addHeaders.TryGetValue(columns(i), colInfo.Value) OrElse
                        addHeaders.TryGetValue(CStr(FormatValue(columns(i), 1)), colInfo.Value) Then ' column in addHeader
                    colInfo.Index = -1
                Else
                    colInfo.Index = -1                     ' column not found in the data array or add.Header
                    colInfo.Value = Nothing
                End If

                outputColumns.Add(colInfo)
            Next
            If Not exists Then
                Return False
            End If
        Else
            ' a special case: columns not provided and _RowNum column provided or HasRowNumber
            If colsByName.ContainsKey("_RowNum") Then
                ' With no usable column list the order is: _RowNum, then the AddHeader columns,
                ' then the remaining data columns from left to right. An existing _RowNum data
                ' column is output only if AddRowNumber or HasRowNumber is set; otherwise the loop
                ' below drops it.
                If AddRowNumber OrElse HasRowNumber Then
                    outputColumns.Add(New ColumnInfo() With {.Name = "_RowNum", .Index = colsByName("_RowNum")})
                End If
            Else
                If AddRowNumber Then
                    ' Without a _RowNum column in the data, the added _RowNum column reads its
                    ' values from data column index 0.
                    outputColumns.Add(New ColumnInfo() With {.Name = "_RowNum", .Index = 0})
                End If
            End If

            ' Records the AddHeader names, so that a data column with the same name, plain or
            ' quoted, is replaced by the AddHeader column instead of appearing twice.
            Dim addHeaders As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            If Not String.IsNullOrEmpty(AddHeader) Then
                Dim headerNames As String() = AddHeader.Split(New String() {Separator}, StringSplitOptions.RemoveEmptyEntries)
                Dim dataValues As String() = New String() {}
                If Not String.IsNullOrEmpty(AddData) Then
                    dataValues = AddData.Split(New String() {Separator}, StringSplitOptions.RemoveEmptyEntries)
                End If
                For i As Integer = 0 To headerNames.Length - 1
                    outputColumns.Add(New ColumnInfo() With {.Name = headerNames(i), .Index = -1, .Value = If(dataValues IsNot Nothing AndAlso dataValues.Length > i, dataValues(i), Nothing)})
                    addHeaders.Add(headerNames(i))
                Next
            End If

            If hasHeader Then
                Dim colName As String
                For i As Integer = data.FirstColumn To data.LastColumn
                    colName = CStr(data.GetValue(data.FirstRow, i))
                    If String.Equals(colName, "_RowNum", StringComparison.OrdinalIgnoreCase) Then
                        Continue For       ' skip "_RowNum", already added
                    End If
                    If Not addHeaders.Contains(colName) Then
                        ' column addHeader overrides original column
                        If addHeaders.Contains(CStr(FormatValue(colName, 1))) Then
                            Continue For   ' column with that name exists in headers collection
                        End If

                        outputColumns.Add(New ColumnInfo() With {.Name = colName, .Index = i})
                    End If
                Next
            Else
                ' Without a header, every column is output under a generated name such as F3 for
                ' index 3. These names are never written, because the header line requires
                ' hasHeader.
                For i As Integer = data.FirstColumn To data.LastColumn
                    outputColumns.Add(New ColumnInfo() With {.Name = "F" + i.ToString("G", CultureInfo.InvariantCulture), .Index = i})
                Next
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' One output column: Index is the data column, or -1 when Value supplies a constant for every
    ''' row.
    ''' </summary>
    Private Structure ColumnInfo
        Public Name As String
        Public Index As Integer
        Public Value As String
    End Structure

    ''' <summary>
    ''' Treats the first row as a header only if each non-null cell in it is a String or a whole
    ''' Double whose invariant text has length 1, 2 or 4. So 7, -5 and 4096 pass, while 123 or 2.5
    ''' mark the row as data. Each column is then classified from its first non-null value below the
    ''' header: String gives 1, anything else 2, and an all-null column 2.
    ''' </summary>
    Private Shared Sub GetFormats(data As IObjectTable, ByRef hasHeader As Boolean, ByRef columnFormats As Integer())
        hasHeader = True
        Dim value As Object
        For j As Integer = data.FirstColumn To data.LastColumn
            value = data.GetValue(data.FirstRow, j)
            If value Is Nothing Then
                Continue For            ' header value can't be null
            End If
            If TypeOf value Is String Then
                Continue For            ' no problems with string
            End If
            If TypeOf value Is Double Then
                If CDbl(value) = Math.Floor(CDbl(value)) Then
                    Select Case CDbl(value).ToString("G", CultureInfo.InvariantCulture).Length   ' this works for Int32 also
                        Case 1, 2, 4
                            Continue For    ' ok to consider header for small int
                    End Select
                End If
            End If
            hasHeader = False
            Exit For
        Next

        columnFormats = New Integer(data.LastColumn) {}
        ' determine column formats
        If data.LastRow = data.FirstRow Then
            If hasHeader Then
                Return     ' only header
            End If
        End If
        For j As Integer = data.FirstColumn To data.LastColumn
            value = Nothing
            For i As Integer = data.FirstRow + If(hasHeader, 1, 0) To data.LastRow
                value = data.GetValue(i, j)
                If value IsNot Nothing Then
                    Exit For
                End If
            Next
            If value Is Nothing Then
                ' all values are null, use NULL
                columnFormats(j) = 2
            Else
                ' Only the first non-null value decides, so a column holding Nothing, then a
                ' String, then a number is treated as text.
                Select Case value.GetType().ToString()
                    Case "System.String"
                        columnFormats(j) = 1
                    Case "System.DateTime"
                        columnFormats(j) = 2
                    Case Else
                        columnFormats(j) = 2
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' The format code matters only for Nothing, which becomes QuoteChar twice under format 1 and
    ''' stays Nothing otherwise; non-null values are formatted by their own type.
    ''' </summary>
    Private Function FormatValue(value As Object, format As Integer) As Object
        If value Is Nothing Then
            If format = 1 Then
                value = QuoteChar + QuoteChar
            End If
        Else
            Select Case value.GetType().ToString()
                Case "System.String"
                    If Not String.IsNullOrEmpty(QuoteChar) Then
                        ' Trims, escapes and wraps the text: with default settings, a"b with
                        ' surrounding spaces becomes "a""b" including the outer quotes.
                        value = QuoteChar + CStr(value).Trim().Replace(QuoteChar, (EscapeChar + QuoteChar)) + QuoteChar
                    Else
                        ' With no QuoteChar, text containing Separator is wrapped in literal
                        ' double quotes, and quotes inside it are not escaped.
                        If CStr(value).IndexOf(Separator, StringComparison.Ordinal) >= 0 Then
                            value = """" + CStr(value).Trim() + """"
                        Else
                            value = CStr(value).Trim()
                        End If
                    End If
                Case "System.DateTime"
                    If Not String.IsNullOrEmpty(DateTimeFormat) Then
                        Dim dt As DateTime
                        Try
                            dt = CDate(value)
                            ' If ToString throws ArgumentOutOfRangeException, value stays a
                            ' DateTime, and StringBuilder then appends it using the current
                            ' culture rather than the invariant one.
                            value = dt.ToString(DateTimeFormat, CultureInfo.InvariantCulture)
                        Catch ex As System.FormatException
                            ' Clearing the property makes every later DateTime on this instance
                            ' use the invariant default form, instead of retrying the failing
                            ' format.
                            DateTimeFormat = Nothing
                            value = String.Format(CultureInfo.InvariantCulture, "{0}", value)
                        Catch ex As System.ArgumentOutOfRangeException
                            ' we just keep the value as-is.
                        End Try
                    Else
                        value = String.Format(CultureInfo.InvariantCulture, "{0}", value)
                    End If
                Case Else
                    ' Numbers and other types use the invariant culture, so 1.5 is written with a
                    ' dot whatever the machine's locale.
                    value = String.Format(CultureInfo.InvariantCulture, "{0}", value)
            End Select
        End If
        Return value
    End Function
End Class
