Imports System.Globalization
Imports System.Text

''' <summary>
''' A set of methods to convert an instance of System.Data.IDataReader to an object.
''' </summary>
Public NotInheritable Class DbDataReaders
    ''' <summary>
    ''' Only shared members; the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Loads a System.Data.DataTable from an instance of System.Data.IDataReader.
    ''' </summary>
    ''' <typeparam name="T">
    ''' A generic type; typically a System.Data.DataTable.
    ''' </typeparam>
    ''' <param name="reader">
    ''' The source instance of System.Data.IDataReader.
    ''' </param>
    ''' <param name="context">
    ''' For System.Data.DataTable operations, the current System.Data.DataTable or an internal instance.
    ''' </param>
    ''' <remarks>
    ''' If context references a System.Data.DataTable from a Binding.Source component with a BindingSource.DataSource property 
    ''' assigned to a System.Windows.Forms.DataGridView.DataSource property, you might have a unhandled exception: 
    ''' You can use the ColumnChanging event, the RowChanging event, the ColumnChanged event, or the RowChanged event to 
    ''' catch Data exceptions arising from a Load(IDataReader, LoadOption, FillErrorEventHandler) call.
    ''' See: http://msdn.microsoft.com/en-us/library/system.data.datatable.load(v=vs.110).aspx
    ''' </remarks>
    Public Shared Sub DbDataReaderToDataTable(Of T)(reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then
            Throw New ArgumentNullException("reader")
        End If

        If context Is Nothing Then
            Throw New ArgumentNullException("context")
        End If

        ' The context must hold a DataTable. Any other type fails this DirectCast with
        ' InvalidCastException.
        Dim table As DataTable = DirectCast(CObj(context), DataTable)
        Dim columnType As Type
        Dim column As DataColumn

        ' Ricrea le colonne della tabella di destinazione.
        table.Columns.Clear()
        ' Columns are rebuilt from the reader's fields, in field order, so Load finds a
        ' matching column for every field.
        For f = 0 To reader.FieldCount - 1
            columnType = reader.GetFieldType(f)

            ' Evita il caricamento parziale se qualcosa va storto durante la creazione o aggiunta della colonna.
            column = Nothing
            Try
                ' A field with no reported type gets a DataColumn of the default type, String.
                If columnType Is Nothing Then
                    column = New DataColumn(reader.GetName(f))
                Else
                    column = New DataColumn(reader.GetName(f), columnType)
                End If

                ' Duplicate field names, such as two "Id" columns from a join, get the first
                ' free numeric suffix. The second becomes "Id1" and a third becomes "Id2".
                If table.Columns.Contains(column.ColumnName) Then
                    For i As Integer = 1 To 10000
                        If Not table.Columns.Contains(column.ColumnName & i.ToString("D", CultureInfo.InvariantCulture)) Then
                            column.ColumnName = column.ColumnName & i.ToString("D", CultureInfo.InvariantCulture)
                            Exit For
                        End If
                    Next

                    ' If suffixes 1 to 10000 are all taken, the field gets no column. Finally
                    ' then disposes the unused column.
                    If table.Columns.Contains(column.ColumnName) Then
                        Continue For
                    End If
                End If

                table.Columns.Add(column)
                ' Clearing the variable after Add keeps Finally from disposing a column the
                ' table now owns.
                column = Nothing
            Finally
                If column IsNot Nothing Then column.Dispose()
            End Try
        Next

        ' http://msdn.microsoft.com/en-us/library/system.data.datatable.load(v=vs.110).aspx
        table.Load(reader, LoadOption.OverwriteChanges)
    End Sub

    Private Shared Sub DbDataReaderLoadHandler(sender As Object, e As FillErrorEventArgs)
        e.Continue = True
    End Sub

    ''' <summary>
    ''' Hands the reader to the Action held in context. The action does all the reading; nothing
    ''' is read here.
    ''' </summary>
    Public Shared Sub DbDataReaderByAction(Of T)(reader As IDataReader, ByRef context As T)
        Dim rowHandler As Action(Of IDataReader) = DirectCast(CObj(context), Action(Of IDataReader))
        rowHandler(reader)
    End Sub

    ''' <summary>
    ''' Writes a fixed-width text grid: a header line, a dashed rule, then one line per row.
    ''' </summary>
    Public Shared Sub DbDataReaderToStringBuilder(Of T)(reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then Exit Sub

        Dim viewText As StringBuilder = DirectCast(CObj(context), StringBuilder)
        Dim rowDiv As StringBuilder = New StringBuilder()
        Dim columnFormulas As List(Of String) = New List(Of String)()
        Dim columnWidths As List(Of Integer) = New List(Of Integer)()
        ' Each column width is the larger of ColumnSize and the name length, capped at 10.
        ' ColumnSize 4 with the name "Amount" gives width 6 and the formula "{0,6} ".
        ' ColumnSize 255 gives width 10.
        Dim columnFormulaDefaultMaxLimit As Integer = 10

        Dim schema As DataTable = reader.GetSchemaTable()
        If schema Is Nothing Then
        Else
            For Each row As DataRow In schema.Rows
                Dim columnSize As Integer = CInt(row("ColumnSize"))
                Dim columnName As String = CStr(row("ColumnName"))
                Dim columnType As String = If(TypeOf row("DataType") Is Type, _
                    DirectCast(row("DataType"), Type).FullName, CStr(row("DataType")))
                Dim columnFormula As String

                If columnName.Length > columnSize Then
                    columnSize = columnName.Length
                End If

                If columnSize > columnFormulaDefaultMaxLimit Then
                    columnSize = columnFormulaDefaultMaxLimit
                End If

                ' Fattorizza la formula e la stringa riepilogativa per l'output del risultato.
                Select Case columnType
                    ' Strings and byte arrays are left-aligned. Every other type is
                    ' right-aligned.
                    Case "System.String", "System.Byte[]"
                        columnFormula = "{0,-" & columnSize.ToString(CultureInfo.InvariantCulture) & "} "
                    Case Else
                        columnFormula = "{0," & columnSize.ToString(CultureInfo.InvariantCulture) & "} "
                End Select

                columnFormulas.Add(columnFormula)
                columnWidths.Add(columnSize)
                viewText.Append(String.Format(CultureInfo.InvariantCulture, columnFormula, columnName))
                ' The rule under each header has the same width plus the separating space, so
                ' the dashes line up with the values.
                rowDiv.Append("-"c, columnSize)
                rowDiv.Append(" ")
            Next

            viewText.AppendLine()
            viewText.AppendLine(rowDiv.ToString())
        End If

        While reader.Read()
            For f = 0 To reader.FieldCount - 1
                If reader.IsDBNull(f) Then
                    ' NULL prints as blank padding of the column width, which keeps later
                    ' columns aligned.
                    viewText.AppendFormat(columnFormulas(f), "")
                Else
                    Dim newValue As Object
                    Dim valueType As String

                    newValue = reader.GetValue(f)
                    valueType = newValue.GetType().ToString()

                    If valueType = "System.Byte[]" Then
                        ' Binary values print as hex without separators. For example, the
                        ' bytes 1 and 171 give "0x01AB".
                        newValue = "0x" & BitConverter.ToString(DirectCast(newValue, Byte())).Replace("-", "")
                    End If

                    ' Mid cuts every value to its column width, which is at most 10 characters.
                    viewText.AppendFormat(columnFormulas(f), Mid(newValue.ToString(), 1, columnWidths(f)))
                End If
            Next
            viewText.AppendLine()
        End While
    End Sub

    ''' <summary>
    ''' Collects only the first column. NULL rows are skipped, so the list can be shorter than
    ''' the row count.
    ''' </summary>
    Public Shared Sub DbDataReaderToObjectList(Of T)(reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then Exit Sub

        Dim objectList As IList(Of Object) = DirectCast(CObj(context), IList(Of Object))

        While reader.Read()
            If Not reader.IsDBNull(0) Then
                objectList.Add(reader.GetValue(0))
            End If
        End While
    End Sub

    ''' <summary>
    ''' Same as the object list, but each value is stored through ToString.
    ''' </summary>
    Public Shared Sub DbDataReaderToStringList(Of T)(reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then Exit Sub

        Dim stringList As IList(Of String) = DirectCast(CObj(context), IList(Of String))

        While reader.Read()
            If Not reader.IsDBNull(0) Then
                stringList.Add(reader.GetValue(0).ToString())
            End If
        End While
    End Sub

    ''' <summary>
    ''' Get the first value from the first column in the first row of a reader.
    ''' </summary>
    ''' <typeparam name="T">
    ''' A generic type.
    ''' </typeparam>
    ''' <param name="reader">
    ''' The source instance of System.Data.IDataReader.
    ''' </param>
    ''' <param name="context">
    ''' In out a generic type with the value (can be set to null).
    ''' </param>
    Public Shared Sub DbDataReaderToObject(Of T)(reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then
            context = Nothing
        Else
            ' Only the first row is read. With no rows, context keeps the value it came in
            ' with; only a null reader resets it.
            If reader.Read() Then
                ' The raw value, DBNull included, goes straight to CType, so T must accept it.
                context = CType(reader.GetValue(0), T)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The result is indexed (column, row) because ReDim Preserve can resize only the last
    ''' dimension, which lets the row count grow. Row 0 holds the column names, and data starts
    ''' at row 1.
    ''' </summary>
    Public Shared Sub DbDataReaderToArray(Of T)(reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then Exit Sub

        Dim keepRowNum As Integer = -1
        Dim fieldCount As Integer = reader.FieldCount
        Dim rowCount As Integer = 1000
        Dim data(fieldCount - 1, rowCount - 1) As Object

        keepRowNum += 1

        ' Column names is first row.
        For f = 0 To fieldCount - 1
            data(f, keepRowNum) = reader.GetName(f)
        Next

        Dim dateValue As Date
        Dim dateRef As DateTime = New DateTime(1899, 12, 30)
        Dim timeValue As TimeSpan
        Dim value As Object

        While reader.Read()
            ' Capacity grows in steps of 1000. When the 1000th data row (index 1000) arrives,
            ' the upper bound moves to 1999.
            keepRowNum += 1

            ' minimal performance optimization, set rowCount every 1000 row
            If keepRowNum = rowCount Then
                ' adjusting upper bounds of the array
                rowCount += 1000

                ' copy data to the new array
                ReDim Preserve data(fieldCount - 1, rowCount - 1)
            End If

            ' set array
            For f = 0 To fieldCount - 1
                Try
                    value = reader.GetValue(f)
                    ' NULL fields leave their slot as Nothing.
                    If DBNull.Value.Equals(value) OrElse value Is Nothing Then Continue For
                Catch ex As Exception
                    ' The MySQL conversion error is matched by type name, so no reference to
                    ' that provider is needed. The field is left empty and the rest of the row
                    ' is still read. Any other exception propagates.
                    Select Case ex.GetType().ToString()
                        Case "MySql.Data.Types.MySqlConversionException"
                            ' Skeeping error.
                        Case Else
                            ' MySql.Data.Types.MySqlConversionException: Value was either too large or too small for an Int32.
                            ' set UseOldSyntax=True;Convert Zero Datetime=True;AllowZeroDateTime=True;
                            ' Treat Tiny As Boolean=False;Default Command Timeout=0

                            Throw
                    End Select
                    Continue For
                End Try

                Select Case value.GetType().ToString()
                    Case "System.DateTime"
                        ' Values dated 1899-12-30, the OLE Automation day zero, hold only a
                        ' time. ToOADate turns them into a day fraction, so 12:00 becomes 0.5.
                        ' Other dates stay DateTime.
                        dateValue = CDate(value)
                        ' *** excel only knows 1900 as an origin and is off by 1 day
                        If dateValue.Date = dateRef Then
                            data(f, keepRowNum) = dateValue.ToOADate()
                        Else
                            data(f, keepRowNum) = dateValue
                        End If
                    Case "System.String"
                        data(f, keepRowNum) = value
                    Case "System.TimeSpan"
                        ' Stored as text. "hh" is the hours component only, so 1.02:03:04
                        ' becomes "02:03:04".
                        timeValue = DirectCast(value, TimeSpan)
                        ' CustomFormat="hh:mm:ss"
                        data(f, keepRowNum) = timeValue.ToString("hh\:mm\:ss", CultureInfo.InvariantCulture)
                    Case "System.Guid"
                        ' Guids are stored in their string form.
                        data(f, keepRowNum) = DirectCast(value, Guid).ToString()
                    Case Else
                        data(f, keepRowNum) = value
                End Select
            Next
        End While

        ' rowCount adjusting -> set exact data new limit
        ReDim Preserve data(fieldCount - 1, keepRowNum)

        ' After trimming, the last row index equals the number of rows read. With no rows,
        ' only the header row remains.
        context = CType(CObj(data), T)
    End Sub

    ''' <summary>
    ''' Same layout as DbDataReaderToArray, with an extra column 0. It holds the header
    ''' "_RowNum", then a zero-based row number, so the first data row gets 0. Reader fields
    ''' move to columns 1 through fieldCount.
    ''' </summary>
    Public Shared Sub DbDataReaderToArrayWithRowNumbers(Of T)(reader As IDataReader, ByRef context As T)
        If reader Is Nothing Then
            Exit Sub
        End If

        Dim keepRowNum As Integer = -1
        Dim fieldCount As Integer = reader.FieldCount
        Dim rowCount As Integer = 1000
        ' An upper bound of fieldCount gives fieldCount + 1 columns, one of them for the row
        ' number.
        Dim data(fieldCount, rowCount - 1) As Object

        keepRowNum += 1

        ' Column names is first row.
        data(0, keepRowNum) = "_RowNum"

        For f = 0 To fieldCount - 1
            data(f + 1, keepRowNum) = reader.GetName(f)
        Next

        Dim dateValue As Date
        Dim dateRef As DateTime = New DateTime(1899, 12, 30)
        Dim timeValue As TimeSpan
        Dim value As Object

        While reader.Read()
            keepRowNum += 1

            ' minimal performance optimization, set rowCount every 1000 row
            If keepRowNum = rowCount Then
                ' adjusting upper bounds of the array
                rowCount += 1000

                ' copy data to the new array
                ReDim Preserve data(fieldCount, rowCount - 1)
            End If

            ' Set array.
            data(0, keepRowNum) = keepRowNum - 1

            For f = 0 To fieldCount - 1
                Try
                    value = reader.GetValue(f)
                    If DBNull.Value.Equals(value) OrElse value Is Nothing Then Continue For
                Catch ex As Exception
                    Select Case ex.GetType().ToString()
                        Case "MySql.Data.Types.MySqlConversionException"
                            ' Skeeping error.
                        Case Else
                            ' MySql.Data.Types.MySqlConversionException: Value was either too large or too small for an Int32.
                            ' set UseOldSyntax=True;Convert Zero Datetime=True;AllowZeroDateTime=True;
                            ' Treat Tiny As Boolean=False;Default Command Timeout=0

                            Throw
                    End Select
                    Continue For
                End Try

                Select Case value.GetType().ToString()
                    Case "System.DateTime"
                        dateValue = CDate(value)
                        ' *** excel only knows 1900 as an origin and is off by 1 day
                        If dateValue.Date = dateRef Then
                            data(f + 1, keepRowNum) = dateValue.ToOADate()
                        Else
                            data(f + 1, keepRowNum) = dateValue
                        End If
                    Case "System.String"
                        data(f + 1, keepRowNum) = value
                    Case "System.TimeSpan"
                        timeValue = DirectCast(value, TimeSpan)
                        ' CustomFormat="hh:mm:ss"
                        data(f + 1, keepRowNum) = timeValue.ToString("hh\:mm\:ss", CultureInfo.InvariantCulture)
                    Case "System.Guid"
                        data(f + 1, keepRowNum) = DirectCast(value, Guid).ToString()
                    ' MySqlDateTime is read late-bound through IsNull and GetDateTime. A null
                    ' value leaves the slot empty.
                    Case "MySql.Data.Types.MySqlDateTime"
                        ' http://www.mono-project.com/docs/database-access/mysql/#column-types

                        If Not value.IsNull Then
                            data(f + 1, keepRowNum) = value.GetDateTime()
                        End If
                    Case Else
                        data(f + 1, keepRowNum) = value
                End Select
            Next
        End While

        ' rowCount adjusting -> set exact data new limit
        ReDim Preserve data(fieldCount, keepRowNum)

        context = CType(CObj(data), T)
    End Sub
End Class
