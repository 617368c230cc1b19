' Turns each result set of an IDataReader into text appended to Result. DataReaderToCsvConverter
' writes separator-delimited rows, quoting string and byte-array columns. DataReaderToTxtConverter
' buffers a whole result set before writing space-padded, aligned columns. In both classes,
' ConvertDataReader walks the result sets with NextResult and hands each one to a private worker,
' which builds the text in a StringBuilder and appends it with &=. Output from earlier calls
' therefore stays until a caller assigns Result, and the format properties must be set before
' ConvertDataReader runs.
Imports System
Imports System.Data
Imports System.Text
Imports System.Globalization

Public Class DataReaderToCsvConverter
    Implements IDataReaderConverter

#Region " Fields "
    ''' <summary>
    ''' Written between every field, including after the optional row-number and AddHeader/AddData
    ''' cells.
    ''' </summary>
    Private _Separator As String = ";"
    Private _QuoteChar As String = """"
    ''' <summary>
    ''' Inserted before each double quote inside string values; with the default, a"b is written as
    ''' a""b.
    ''' </summary>
    Private _EscapeChar As String = """"
    ''' <summary>
    ''' When empty, DateTime values that carry a time of day are written through the plain {0}
    ''' invariant path; DateFormat also falls back to this value when its own field is empty.
    ''' </summary>
    Private _DateTimeFormat As String = String.Empty
    Private _DateFormat As String = String.Empty
    Private _TimeFormat As String = "HH:mm:ss"
    ''' <summary>
    ''' True by default, so neither the _RowNum column nor the 0-based row counter is written.
    ''' </summary>
    Private _SkipRowNumber As Boolean = True
    ''' <summary>
    ''' Text written raw in front of the column names, before any quoting; AddData does the same in
    ''' front of each data row.
    ''' </summary>
    Private _AddHeader As String
    Private _AddData As String
    Private _SkipHeaderOutput As Boolean = False
    Private _Result As String
#End Region

#Region " Properties "
    Public Property Separator() As String
        Get
            Return Me._Separator
        End Get
        Set(ByVal value As String)
            Me._Separator = value
        End Set
    End Property

    Public Property QuoteChar() As String
        Get
            Return Me._QuoteChar
        End Get
        Set(ByVal value As String)
            Me._QuoteChar = value
        End Set
    End Property

    Public Property EscapeChar() As String
        Get
            Return Me._EscapeChar
        End Get
        Set(ByVal value As String)
            Me._EscapeChar = value
        End Set
    End Property

    Public Property DateTimeFormat() As String
        Get
            Return Me._DateTimeFormat
        End Get
        Set(ByVal value As String)
            Me._DateTimeFormat = value
        End Set
    End Property

    Public Property DateFormat() As String
        Get
            ' An empty date format falls back to DateTimeFormat; if both are empty,
            ' DateTime.ToString receives an empty format and produces its general "G" form.
            If String.IsNullOrEmpty(Me._DateFormat) Then
                Return Me.DateTimeFormat
            Else
                Return Me._DateFormat
            End If
        End Get
        Set(ByVal value As String)
            Me._DateFormat = value
        End Set
    End Property

    Public Property TimeFormat() As String
        Get
            Return Me._TimeFormat
        End Get
        Set(ByVal value As String)
            ' An empty value restores the default pattern; the escaped colons are literal rather
            ' than the culture's time separator, which gives the same text as HH:mm:ss under the
            ' invariant culture.
            If String.IsNullOrEmpty(value) Then
                Me._TimeFormat = "HH\:mm\:ss"
            Else
                Me._TimeFormat = value
            End If
        End Set
    End Property

    Public Property SkipRowNumber() As Boolean
        Get
            Return Me._SkipRowNumber
        End Get
        Set(ByVal value As Boolean)
            Me._SkipRowNumber = value
        End Set
    End Property

    Public Property AddHeader() As String
        Get
            Return Me._AddHeader
        End Get
        Set(ByVal value As String)
            Me._AddHeader = value
        End Set
    End Property

    Public Property AddData() As String
        Get
            Return Me._AddData
        End Get
        Set(ByVal value As String)
            Me._AddData = value
        End Set
    End Property

    Public Property SkipHeaderOutput() As Boolean
        Get
            Return Me._SkipHeaderOutput
        End Get
        Set(ByVal value As Boolean)
            Me._SkipHeaderOutput = value
        End Set
    End Property

    ''' <summary>
    ''' Accumulates across result sets and calls, because the converter only appends to it.
    ''' </summary>
    Public Property Result() As String Implements IDataReaderConverter.Result
        Get
            Return Me._Result
        End Get
        Set(ByVal value As String)
            Me._Result = value
        End Set
    End Property
#End Region

#Region " Overrides methods "
    ''' <summary>
    ''' The Do...Loop While converts the current result set before asking for the next, so the first
    ''' set is processed without a NextResult call; each set appends its own header and rows.
    ''' </summary>
    Public Sub ConvertDataReader(ByVal reader As System.Data.IDataReader) Implements IDataReaderConverter.ConvertDataReader
        If reader Is Nothing Then
            Return
        End If

        Do
            ConvertDataReaderToCsv(reader)
        Loop While reader.NextResult()
    End Sub
#End Region

#Region " Methods "
    Private Sub ConvertDataReaderToCsv(ByVal reader As System.Data.IDataReader)
        If reader Is Nothing Then
            Return
        End If
        ' A result set without columns adds nothing, not even a header line.
        If reader.FieldCount = 0 Then
            Return
        End If

        Dim index As Integer
        Dim value As Object
        Dim CsvString As StringBuilder = New StringBuilder()
        Dim fieldFormats As New List(Of String)
        Dim schemaTable As DataTable = reader.GetSchemaTable()
        ' TimeSpan values are added to this anchor so that DateTime custom patterns can format
        ' them; only the time of day prints, so a span of 25 hours comes out as 01:00:00.
        Dim baseDate As Date = New Date(1899, 12, 30)
        ' Per column: 1 when the provider type reads as date, 2 when it reads as time, 0
        ' otherwise; this steers the DateTime formatting below.
        Dim dateTimeHint(reader.FieldCount - 1) As Integer
        Dim i As Integer

        If schemaTable IsNot Nothing Then
            If Not SkipRowNumber AndAlso Not SkipHeaderOutput Then
                CsvString.Append("_RowNum")
                CsvString.Append(Me.Separator)
            End If
            If Not String.IsNullOrEmpty(Me.AddHeader) AndAlso Not SkipHeaderOutput Then
                CsvString.Append(Me.AddHeader)
                CsvString.Append(Me.Separator)
            End If
            ' Schema rows are paired with reader columns by position, so the schema row counted as
            ' i supplies the type for column i.
            i = -1
            For Each schemaRow As System.Data.DataRow In schemaTable.Rows
                i += 1
                Dim columnName As String = reader.GetName(i)
                Dim dataType As Object = schemaRow("DataType")
                ' DataType is normally a Type; any other value is compared by its string form, so
                ' the Select Case can match full type names.
                Dim datatypeName As String = If(TypeOf dataType Is Type, DirectCast(dataType, Type).FullName, CStr(dataType))
                Dim providerType As Object
                ' A schema table without a ProviderType column throws ArgumentException from the
                ' row indexer, which leaves the type unknown; a DbType value becomes its enum
                ' name, such as Date or Time.
                Try
                    providerType = schemaRow("ProviderType")
                    If TypeOf providerType Is System.Data.DbType Then
                        providerType = CType(providerType, System.Data.DbType).ToString()
                    End If
                Catch ex As ArgumentException
                    providerType = Nothing
                End Try
                ' Kept in fieldFormats by ordinal and reused for the header cell and every value;
                ' string and byte-array columns are wrapped in QuoteChar, so {0} becomes "{0}" by
                ' default, while floating and decimal types stay unquoted like the default.
                Dim fieldFormat As String = "{0}"
                Select Case datatypeName
                    Case "System.String", "System.Byte[]"
                        fieldFormat = Me.QuoteChar & "{0}" & Me.QuoteChar
                    Case "System.Double", "System.Decimal", "System.Single"
                    Case "System.DateTime"
                        If providerType IsNot Nothing Then
                            ' The match ignores case, so both Date and date set the hint.
                            Select Case providerType.ToString().ToLowerInvariant()
                                Case "date"
                                    dateTimeHint(i) = 1
                                Case "time"
                                    dateTimeHint(i) = 2
                            End Select
                        End If
                End Select

                fieldFormats.Add(fieldFormat)

                If Not Me.SkipHeaderOutput Then
                    ' The column name goes through the column's own format, so text columns also
                    ' get quoted header cells.
                    CsvString.Append(String.Format(CultureInfo.InvariantCulture, fieldFormat, columnName))
                    CsvString.Append(Me.Separator)
                End If
            Next

            If Not Me.SkipHeaderOutput Then
                ' Drops the separator left after the last header cell, then ends the header line.
                CsvString.Remove(CsvString.Length - 1, 1)
                CsvString.AppendLine()
            End If

        End If

        ' Written before the increment, so the first data row is numbered 0; it is written even
        ' when SkipHeaderOutput hides the _RowNum header.
        Dim rowNumber As Integer = 0
        Do While reader.Read
            If Not SkipRowNumber Then
                CsvString.Append(rowNumber)
                CsvString.Append(Me.Separator)
            End If
            If Not String.IsNullOrEmpty(Me.AddData) Then
                CsvString.Append(Me.AddData)
                CsvString.Append(Me.Separator)
            End If
            rowNumber += 1
            For index = 0 To reader.FieldCount - 1
                If index > 0 Then
                    CsvString.Append(Me.Separator)
                End If

                ' A null becomes an empty cell, which in a quoted column shows as two quote
                ' characters.
                If reader.IsDBNull(index) Then
                    CsvString.AppendFormat(fieldFormats(index), "")
                    Continue For
                End If

                value = reader.GetValue(index)
                If value Is Nothing Then
                    value = String.Empty
                Else
                    Select Case value.GetType.ToString
                        Case "System.String"
                            ' Only the double-quote character is escaped, whatever QuoteChar is;
                            ' the surrounding quotes come from the column format at the end.
                            value = CType(value, String).Replace("""", Me.EscapeChar & """")

                        Case "System.Byte[]"
                            ' Bytes become uppercase hex without dashes, so the bytes 10 and 255
                            ' give 0x0AFF.
                            value = "0x" & BitConverter.ToString(CType(value, Byte())).Replace("-", "")

                        Case "System.DateTime"
                            Dim dtValue As Date = CType(value, Date)
                            ' Order matters here. A date hint, or a time of exactly 00:00:00,
                            ' takes DateFormat first, so a midnight value loses its time.
                            ' Otherwise a time hint, or a value whose date is the
                            ' DateTime.MinValue date, takes TimeFormat.
                            If dateTimeHint(index) = 1 OrElse (dtValue.TimeOfDay = TimeSpan.Zero) Then
                                value = dtValue.ToString(Me.DateFormat, CultureInfo.InvariantCulture)
                            ElseIf dateTimeHint(index) = 2 OrElse (dtValue.Date = DateTime.MinValue) Then
                                value = dtValue.ToString(Me.TimeFormat, CultureInfo.InvariantCulture)
                            ElseIf Not String.IsNullOrEmpty(Me.DateTimeFormat) Then
                                ' An invalid pattern throws FormatException. DateTimeFormat is
                                ' then cleared, so later values go straight to the general form
                                ' and DateFormat's fallback also becomes empty. An out-of-range
                                ' error keeps the pattern and only falls back for this one value.
                                Try
                                    value = dtValue.ToString(Me.DateTimeFormat, CultureInfo.InvariantCulture)
                                Catch ex As FormatException
                                    Me.DateTimeFormat = Nothing
                                    value = String.Format(CultureInfo.InvariantCulture, "{0}", reader.GetValue(index))
                                Catch ex2 As ArgumentOutOfRangeException
                                    value = String.Format(CultureInfo.InvariantCulture, "{0}", reader.GetValue(index))
                                End Try
                            Else
                                value = String.Format(CultureInfo.InvariantCulture, "{0}", value)
                            End If

                        Case "System.TimeSpan"
                            ' A span of 1 hour 30 minutes becomes 01:30:00 with the default
                            ' format.
                            Dim dtValue As Date = baseDate.Add(CType(value, TimeSpan))
                            value = dtValue.ToString(Me.TimeFormat, CultureInfo.InvariantCulture)
                        Case Else
                            value = String.Format(CultureInfo.InvariantCulture, "{0}", value)
                    End Select
                End If
                ' Every value is already text here; passing it through the column format applies
                ' the quoting last.
                CsvString.AppendFormat(fieldFormats(index), value)
            Next
            CsvString.AppendLine()
        Loop
        ' Appended rather than assigned, so each result set adds to what earlier ones wrote.
        Me.Result &= CsvString.ToString
    End Sub
#End Region
End Class

Public Class DataReaderToTxtConverter
    Implements IDataReaderConverter

#Region " Fields "
    Private _DateTimeFormat As String = "G"
    Private _DateFormat As String = String.Empty
    Private _TimeFormat As String = "HH\:mm\:ss"
    Private _SkipRowNumber As Boolean = True
    Private _SkipHeaderOutput As Boolean = False
    Private _Result As String
    ''' <summary>
    ''' Set when a lone value's line break was left off, so that the next result set written into
    ''' the same Result first adds that break back.
    ''' </summary>
    Private IsRemovedLineEnd As Boolean
#End Region

#Region " Properties "
    Public Property DateTimeFormat() As String
        Get
            Return Me._DateTimeFormat
        End Get
        Set(ByVal value As String)
            ' The candidate pattern is tried on the current time; if formatting throws, the
            ' earlier pattern is kept and the new value is ignored without raising an error.
            Try
                Now.ToString(value, CultureInfo.InvariantCulture)
                Me._DateTimeFormat = value
            Catch ex As FormatException
            Catch ex2 As ArgumentOutOfRangeException
            End Try
        End Set
    End Property

    Public Property DateFormat() As String
        Get
            If String.IsNullOrEmpty(Me._DateFormat) Then
                Return Me.DateTimeFormat
            Else
                Return Me._DateFormat
            End If
        End Get
        Set(ByVal value As String)
            Me._DateFormat = value
        End Set
    End Property

    Public Property TimeFormat() As String
        Get
            Return Me._TimeFormat
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                Me._TimeFormat = "HH\:mm\:ss"
            Else
                Me._TimeFormat = value
            End If
        End Set
    End Property

    Public Property SkipRowNumber() As Boolean
        Get
            Return Me._SkipRowNumber
        End Get
        Set(ByVal value As Boolean)
            Me._SkipRowNumber = value
        End Set
    End Property

    Public Property SkipHeaderOutput() As Boolean
        Get
            Return Me._SkipHeaderOutput
        End Get
        Set(ByVal value As Boolean)
            Me._SkipHeaderOutput = value
        End Set
    End Property

    Public Property Result() As String Implements IDataReaderConverter.Result
        Get
            Return Me._Result
        End Get
        Set(ByVal value As String)
            Me._Result = value
            ' A line break held back from earlier output is not owed to the new text.
            Me.IsRemovedLineEnd = False
        End Set
    End Property
#End Region

#Region " Overrides methods "
    Public Sub ConvertDataReader(ByVal reader As System.Data.IDataReader) Implements IDataReaderConverter.ConvertDataReader
        If reader Is Nothing Then
            Return
        End If

        Do
            ConvertDataReaderToText(reader)
        Loop While reader.NextResult()
    End Sub
#End Region

#Region " Methods "
    Private Sub ConvertDataReaderToText(ByVal reader As System.Data.IDataReader)
        If reader Is Nothing Then
            Return
        End If
        If reader.FieldCount = 0 Then
            Return
        End If

        Dim lastRow As Integer = 0
        Dim columns As Integer
        Dim ColumnWidth() As Integer
        Dim alignRight() As Boolean
        Dim columnFormats() As String
        ' Cells are indexed [column, row], with rows in the last dimension because ReDim Preserve
        ' can only resize that one; row 0 holds the column names.
        Dim datas(,) As String
        Dim rowCapacity As Integer
        Dim column As Integer
        Dim rowCount As Integer
        Dim rowid As Integer

        columns = reader.FieldCount
        ' Widest text per column, starting from the length of the column name.
        ReDim ColumnWidth(reader.FieldCount - 1)
        ' Set once any value in the column takes the Case Else branch, for example a number, and
        ' this right-aligns the whole column.
        ReDim alignRight(reader.FieldCount - 1)
        ReDim columnFormats(reader.FieldCount - 1)

        lastRow = -1
        rowCapacity = 1000
        ReDim datas(columns - 1, rowCapacity - 1)

        lastRow += 1
        For column = 0 To columns - 1
            datas(column, lastRow) = reader.GetName(column)
            ColumnWidth(column) = reader.GetName(column).Length
        Next

        Dim baseDate As New Date(1899, 12, 30)
        Do While reader.Read
            lastRow += 1
            ' lastRow is the slot being filled, so reaching rowCapacity means the array is full;
            ' it then grows by 1000 rows.
            If lastRow = rowCapacity Then
                rowCapacity += 1000
                ReDim Preserve datas(columns - 1, rowCapacity - 1)
            End If
            For column = 0 To columns - 1
                ' Null cells stay Nothing, which formats as blank padding and doesn't widen the
                ' column.
                If reader.IsDBNull(column) Then
                    Continue For
                End If

                Dim value As Object = reader.Item(column)
                If value Is Nothing Then
                    Continue For
                End If

                Select Case value.GetType.ToString
                    Case "System.DateTime"
                        ' Every DateTime here uses DateTimeFormat, with no separate date-only or
                        ' time-only cases.
                        datas(column, lastRow) = CType(value, Date).ToString(Me.DateTimeFormat, CultureInfo.InvariantCulture)

                    Case "System.String"
                        datas(column, lastRow) = CStr(value)

                    Case "System.TimeSpan"
                        Dim dtValue As Date = baseDate.Add(CType(value, TimeSpan))
                        datas(column, lastRow) = dtValue.ToString(Me.TimeFormat, CultureInfo.InvariantCulture)

                    Case "System.Guid"
                        datas(column, lastRow) = CType(value, Guid).ToString

                    Case "System.Byte[]"
                        datas(column, lastRow) = "0x" & BitConverter.ToString(CType(value, Byte())).Replace("-", "")

                    Case Else
                        alignRight(column) = True
                        datas(column, lastRow) = String.Format(CultureInfo.InvariantCulture, "{0}", value)
                End Select
                If datas(column, lastRow).Length > ColumnWidth(column) Then
                    ColumnWidth(column) = datas(column, lastRow).Length
                End If
            Next
        Loop

        ' When DbSqlConnect.IsRefcursorNameSelect returns True for this buffer, the result set
        ' writes nothing.
        If DbSqlConnect.IsRefcursorNameSelect(reader, columns, lastRow, datas(0, 0)) Then
            Return
        End If

        rowCount = lastRow + 1

        ' A width of 5, left-aligned, gives {0,-5} and turns ab into "ab   "; the last column uses
        ' plain {0}, so lines carry no trailing padding.
        For column = 0 To columns - 2
            If alignRight(column) Then
                columnFormats(column) = "{0," & ColumnWidth(column).ToString("G", CultureInfo.InvariantCulture) & "}"
            Else
                columnFormats(column) = "{0,-" & ColumnWidth(column).ToString("G", CultureInfo.InvariantCulture) & "}"
            End If
        Next
        columnFormats(columns - 1) = "{0}"

        ' The row-number cell is as wide as the digit count of rowCount, which includes the header
        ' row; 11 data rows give rowCount 12 and so {0,-2}.
        Dim formatterRowId As String = "{0,-" & rowCount.ToString("G", CultureInfo.InvariantCulture).Length.ToString("G", CultureInfo.InvariantCulture) & "}"
        ' When row numbers show with the header, the header line gets # in the number cell and the
        ' flag then switches to numbering. Without the header, numbering starts at once. Either
        ' way a data row's number is its index in datas, starting at 1.
        Dim isOutputRowID As Boolean = Not (Me.SkipRowNumber OrElse Me.SkipHeaderOutput)
        Dim isOutputRowNumberChar As Boolean = (Not Me.SkipRowNumber) AndAlso Me.SkipHeaderOutput
        ' Skipping the header just starts the loop past row 0 of datas.
        Dim firstRow As Integer = If(Me.SkipHeaderOutput, 1, 0)
        Dim txt As New StringBuilder()
        For rowid = firstRow To rowCount - 1
            If isOutputRowNumberChar Then
                txt.AppendFormat(formatterRowId, rowid)
                txt.Append(" ")
            ElseIf isOutputRowID Then
                txt.AppendFormat(formatterRowId, "#")
                txt.Append(" ")
                isOutputRowNumberChar = True
            End If
            For column = 0 To columns - 2
                txt.AppendFormat(columnFormats(column), datas(column, rowid))
                txt.Append(" ")
            Next
            txt.AppendFormat(columnFormats(columns - 1), datas(columns - 1, rowid))
            txt.AppendLine()
        Next

        ' Skip last line break
        If rowCount = 2 AndAlso columns = 1 AndAlso String.IsNullOrEmpty(Me._Result) AndAlso txt.Length > 1 Then
            ' A single value (one column, one data row) written first leaves out its line break.
            ' For example, a scalar query prints with no line break.
            txt.Remove(txt.Length - Environment.NewLine.Length, Environment.NewLine.Length)
            IsRemovedLineEnd = True
        ElseIf IsRemovedLineEnd Then
            ' The break held back after the earlier lone value is written before this result set's
            ' text, so the two outputs don't run together.
            Me._Result &= Environment.NewLine
            IsRemovedLineEnd = False
        End If

        ' Appended, so Result builds up across result sets and calls until it is assigned.
        Me._Result &= txt.ToString
    End Sub
#End Region
End Class
