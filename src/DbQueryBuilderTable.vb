' Generates plain INSERT, UPDATE and DELETE statements for one table from worksheet rows, using
' the server's row formats. The constructor turns the field descriptions into FieldBinding entries
' that say where each value comes from (a table column, a common value, or nowhere) and which
' statement parts use it. It also picks the key fields for WHERE clauses. InsertQuery, UpdateQuery
' and DeleteQuery each read one row, convert values to SQL literals through the server's data
' types, and append one statement through the base builder's counter.
Imports System.Globalization

Public Class DbQueryBuilderTable
    Inherits gsqlcmd.DbQueryBuilderBase
    Implements gsqlcmd.IDbQueryBuilder

    ''' <summary>
    ''' Holds one entry per field, in the order of the constructor's fields. TableColumn is -1 when
    ''' the value is not read from the table; then CommonSQLValue, if set, supplies a literal
    ''' already converted to SQL. LoadedColumn 0 means the field has no loaded column.
    ''' </summary>
    Private Class FieldBinding
        Friend SqlName As String
        Friend DataTypeProperties As DbDataTypeProperties
        Friend TableColumn As Integer
        Friend LoadedColumn As Integer
        Friend IsInsertField As Boolean
        Friend IsUpdateField As Boolean
        Friend IsWhereField As Boolean
        Friend IsInsertGuid As Boolean
        Friend IsNullable As Boolean
        Friend Property CommonSQLValue As String
        Friend IsSkipField As Boolean
    End Class

    Private InsertCommandFormat As String
    Private UpdateCommandFormat As String
    Private DeleteCommandFormat As String
    Private Fields As New List(Of FieldBinding)
    Public Property InverseArray As Boolean Implements gsqlcmd.IDbQueryBuilder.InverseArray
    Public Property InsertNulls As Boolean
    ''' <summary>
    ''' Set when the constructor received loadedFieldColumns. DeleteQuery uses it to decide whether
    ''' its array holds loaded data or is the table itself.
    ''' </summary>
    Private HasLoadedData As Boolean


    ''' <summary>
    ''' server, fields and fieldColumns must be non-null. loadedFieldColumns and values may be
    ''' Nothing; when values is Nothing, every field without a table column is skipped.
    ''' </summary>
    Public Sub New(ByVal server As DbServer, ByVal queryObject As String, ByVal fields As IEnumerable(Of IDbQueryBuilderField),
    ByVal fieldColumns As IDictionary(Of String, Integer), ByVal loadedFieldColumns As IDictionary(Of String, Integer),
    ByVal values As IDictionary(Of String, Object), ByVal insertIdentity As Boolean)
        MyBase.New(server)
        If server Is Nothing Then Throw New ArgumentNullException("server")
        If fields Is Nothing Then Throw New ArgumentNullException("fields")
        If fieldColumns Is Nothing Then Throw New ArgumentNullException("fieldColumns")
        Me.QueryObject = server.GetCanonicObject(queryObject)
        Me.InsertCommandFormat = server.InsertRowFormat
        Me.UpdateCommandFormat = server.UpdateRowFormat
        Me.DeleteCommandFormat = server.DeleteRowFormat
        Me.HasLoadedData = (loadedFieldColumns IsNot Nothing)

        Dim columnFormat As String = server.ColumnNameFormat
        Dim columnIndex As Integer
        Dim hasPK As Boolean = False
        Dim hasIdentity As Boolean = False
        Dim value As Object = Nothing

        ' A binding is added for every field before any Continue For. This lets the second loop
        ' below match Me.Fields(index) to the same field by position.
        For Each field As IDbQueryBuilderField In fields
            Me.Fields.Add(New FieldBinding)
            With Me.Fields(Me.Fields.Count - 1)
                .SqlName = String.Format(CultureInfo.InvariantCulture, columnFormat, field.Name)
                .DataTypeProperties = field.DataTypeProperties
                .IsNullable = field.IsNullable
                ' Left at 0 when the name is not among the loaded columns. UpdateQuery and
                ' DeleteQuery treat a LoadedColumn below 1 as not loaded.
                If (loadedFieldColumns IsNot Nothing) AndAlso loadedFieldColumns.TryGetValue(field.Name, columnIndex) Then .LoadedColumn = columnIndex
                .TableColumn = -1
                ' A field bound to neither a table column nor a common value is marked skipped. It
                ' leaves the loop before its key, identity and insert/update flags are set, so it
                ' never counts toward hasPK or hasIdentity.
                If fieldColumns.TryGetValue(field.Name, columnIndex) Then
                    .TableColumn = columnIndex
                ElseIf values Is Nothing Then
                    'Skip a field
                    .IsSkipField = True
                    Continue For
                ElseIf values.TryGetValue(field.Name, value) Then
                    'Insert a common value
                    .CommonSQLValue = server.DataTypes.ExcelValueToSqlValue(value, .DataTypeProperties, .IsNullable)
                Else
                    .IsSkipField = True
                    Continue For
                End If

                'Having checked field, consider to include it to INSERT and UPDATE SET ... query part
                If field.IsPrimaryKey Then
                    hasPK = True
                    ' Only a key like this gets a new Guid in InsertQuery when its cell is
                    ' Nothing.
                    If server.DataTypes.IsGuidSuitable(field.DataType, field.MaxLength) Then
                        .IsInsertGuid = True
                    End If
                End If
                If field.IsIdentity Then
                    hasIdentity = True
                    ' An identity field is written only when insertIdentity is set, and then Query
                    ' wraps the whole script in the server's identity-insert on/off statements.
                    ' Otherwise an identity field is never inserted or updated.
                    If insertIdentity Then
                        .IsInsertField = True
                        MyBase.HasInsertIdentity = True
                    End If
                ElseIf field.IsComputed Then

                ' Fields of a type with no worksheet mapping, and image fields, get no insert or
                ' update flag. They can only serve as keys.
                ElseIf .DataTypeProperties.ExcelType <> DbExcelType.NotSupported AndAlso .DataTypeProperties.ExcelType <> DbExcelType.ImageType Then
                    'Always insert and update
                    If field.IsPrimaryKey AndAlso loadedFieldColumns Is Nothing Then
                        'Existing primary key is set as a matching criterion - forcing UPDATE query to use only LoadedData,
                        'without AreEqual function (see below)
                        .IsInsertField = True
                        .IsUpdateField = False
                    Else
                        .IsInsertField = True
                        .IsUpdateField = True
                    End If
                End If
            End With
        Next

        'Identifying KEY fields (which are used to locate existing data row)
        Dim index As Integer = -1
        ' Key selection works like this: a primary key always becomes a WHERE field. With no
        ' primary key, identity fields become the keys; with neither, every non-computed field
        ' does. hasPK and hasIdentity reflect only fields that were not skipped.
        For Each field As IDbQueryBuilderField In fields
            index += 1
            With Me.Fields(index)
                ' A skipped field with no loaded column is never a key. A skipped field that does
                ' have a loaded column can still become one, with no table value.
                If .LoadedColumn = 0 AndAlso .IsSkipField Then Continue For
                If Not field.IsPrimaryKey Then
                    ' Example: a table with columns A and B, neither of them a key nor an
                    ' identity, makes both A and B WHERE fields. Each UPDATE or DELETE then
                    ' matches the row by all of its values.
                    If Not hasPK AndAlso field.IsIdentity Then
                    ElseIf Not hasPK AndAlso Not hasIdentity AndAlso Not field.IsComputed Then
                    Else
                        Continue For
                    End If
                End If
                .IsWhereField = True
            End With
        Next


        ' With a primary key or identity the key picks out one row, so the literal text " TOP(1)"
        ' is removed from the update and delete formats. Any other spelling of it stays.
        If hasPK OrElse hasIdentity Then
            Me.UpdateCommandFormat = Me.UpdateCommandFormat.Replace(" TOP(1)", "")
            Me.DeleteCommandFormat = Me.DeleteCommandFormat.Replace(" TOP(1)", "")
        End If
    End Sub

    '=========================================================================================================================

    Public Shadows Function Query() As String Implements gsqlcmd.IDbQueryBuilder.Query
        Return MyBase.Query
    End Function

    Public Property GroupSize() As Integer Implements gsqlcmd.IDbQueryBuilder.GroupSize
        Get
            Return MyBase.BaseGroupSize
        End Get
        Set(ByVal value As Integer)
            MyBase.BaseGroupSize = value
        End Set
    End Property

    Public ReadOnly Property BatchCommands() As System.Collections.Generic.IList(Of gsqlcmd.DbBatchCommand) Implements gsqlcmd.IDbQueryBuilder.BatchCommands
        Get
            Return Nothing
        End Get
    End Property

    Public Shadows Function HasData() As Boolean Implements gsqlcmd.IDbQueryBuilder.HasData
        Return MyBase.HasData()
    End Function

    '============================================================================================================================

    Public Sub InsertQuery(ByVal tableData(,) As Object, ByVal tableRow As Integer) Implements gsqlcmd.IDbQueryBuilder.InsertQuery
        If tableData Is Nothing Then Throw New ArgumentNullException("tableData")
        Dim fieldsList As New System.Text.StringBuilder
        Dim valuesList As New System.Text.StringBuilder
        Dim sqlValue As String
        Dim value As Object

        ' Inserted columns follow the field order. Values are read from (tableRow, TableColumn),
        ' or from (TableColumn, tableRow) when InverseArray is set.
        For Each field As FieldBinding In Me.Fields
            If Not field.IsInsertField Then Continue For
            If field.TableColumn >= 0 Then
                'This field is set from the worksheet table
                If Me.InverseArray Then
                    value = tableData(field.TableColumn, tableRow)
                Else
                    value = tableData(tableRow, field.TableColumn)
                End If
                ' A long text value leaves this column out of the INSERT altogether.
                If DbSqlHelper.IsLongTextValue(value) Then Continue For
                If value Is Nothing AndAlso field.IsInsertGuid Then
                    value = System.Guid.NewGuid
                End If
                sqlValue = Me.Server.DataTypes.ExcelValueToSqlValue(value, field.DataTypeProperties, field.IsNullable)
            Else
                sqlValue = field.CommonSQLValue
            End If
            ' A literal exactly equal to "NULL" (case-sensitive) leaves the column out of both
            ' lists, unless InsertNulls is on and the field is nullable.
            If Not String.Equals(sqlValue, "NULL", StringComparison.Ordinal) OrElse (Me.InsertNulls AndAlso field.IsNullable) Then
                If fieldsList.Length > 0 Then
                    fieldsList.Append(", ")
                    valuesList.Append(", ")
                End If
                fieldsList.Append(field.SqlName)
                valuesList.Append(sqlValue)
            End If
        Next

        ' Format arguments: {0} is the canonical table name, {1} the column list and {2} the value
        ' list.
        MyBase.IncrementCommandCount()
        MyBase.TotalQuery.AppendFormat(CultureInfo.InvariantCulture, Me.InsertCommandFormat, Me.QueryObject, fieldsList.ToString, valuesList.ToString)
    End Sub

    Public Sub UpdateQuery(ByVal tableData(,) As Object, ByVal tableRow As Integer) Implements gsqlcmd.IDbQueryBuilder.UpdateQuery
        UpdateQuery(tableData, tableRow, Nothing, 0)
    End Sub

    ''' <summary>
    ''' Example without loaded data, with Id as primary key and Name bound: Id is a WHERE field but
    ''' not an update field. Name has LoadedColumn 0, so it counts as changed unless it is long
    ''' text. If they convert to 5 and 'x', the changes are Name = 'x' and the criteria Id = 5.
    ''' </summary>
    Public Sub UpdateQuery(ByVal tableData(,) As Object, ByVal tableRow As Integer, ByVal loadedData(,) As Object, ByVal loadedRow As Integer) Implements gsqlcmd.IDbQueryBuilder.UpdateQuery
        If tableData Is Nothing Then Throw New ArgumentNullException("tableData")

        Dim changes As New System.Text.StringBuilder
        Dim criteria As New System.Text.StringBuilder
        Dim insertInstead As Boolean = False

        Dim sqlTableValue As String
        Dim tableValue As Object
        Dim sqlLoadedValue As String
        Dim fieldChanged As Boolean

        Dim noLoadedData As Boolean = (loadedData Is Nothing)

        For Each field As FieldBinding In Me.Fields
            If Not field.IsUpdateField AndAlso Not field.IsWhereField Then Continue For
            'Compare table and loaded values
            If field.TableColumn >= 0 Then
                If Me.InverseArray Then
                    tableValue = tableData(field.TableColumn, tableRow)
                Else
                    tableValue = tableData(tableRow, field.TableColumn)
                End If
                sqlTableValue = Me.Server.DataTypes.ExcelValueToSqlValue(tableValue, field.DataTypeProperties, field.IsNullable)
            Else
                tableValue = Nothing
                sqlTableValue = field.CommonSQLValue
            End If
            ' Loaded values are always read as (loadedRow, LoadedColumn), whatever InverseArray
            ' says. Without loaded data or a loaded column, the loaded side is the literal NULL.
            If loadedData Is Nothing OrElse field.LoadedColumn < 1 Then
                sqlLoadedValue = "NULL"
            Else
                sqlLoadedValue = Me.Server.DataTypes.ExcelValueToSqlValue(loadedData(loadedRow, field.LoadedColumn), field.DataTypeProperties, field.IsNullable)
            End If

            'Compare table value and loaded db value
            If Not field.IsUpdateField Then
                fieldChanged = False
            ElseIf field.LoadedColumn = 0 Then
                'This is not a field from the database: just checking the "long text" rules
                fieldChanged = Not DbSqlHelper.IsLongTextValue(tableValue)
            ElseIf sqlTableValue = sqlLoadedValue Then
                'Values are equal: field not modified
                fieldChanged = False
            Else
                'Values differ: field is modified
                fieldChanged = True
            End If

            If fieldChanged AndAlso Not field.IsNullable AndAlso String.Equals(sqlTableValue, "NULL", StringComparison.OrdinalIgnoreCase) Then
                'A NULL value cannot be assigned to a not-null field
                fieldChanged = False
            End If

            If fieldChanged Then
                If changes.Length > 0 Then changes.Append(", ")
                changes.Append(field.SqlName)
                changes.Append(" = ")
                changes.Append(sqlTableValue)
            End If

            'WHERE part
            If field.IsWhereField Then
                If criteria.Length > 0 Then criteria.Append(" AND ")
                criteria.Append(field.SqlName)
                criteria.Append(" = ")
                If noLoadedData Then
                    'There is no loaded data - comparting the table data with the table data: using table data for the WHERE part
                    criteria.Append(sqlTableValue)
                Else
                    'Using the WHERE part with loaded data
                    criteria.Append(sqlLoadedValue)
                    ' A key whose loaded value converts to NULL turns this row into an InsertQuery
                    ' call instead of an UPDATE.
                    If String.Equals(sqlLoadedValue, "NULL", StringComparison.OrdinalIgnoreCase) Then insertInstead = True
                End If
            End If
        Next

        'If there are no loaded values, the WHERE part always contains IS NULL
        criteria.Replace("= NULL", "IS NULL")

        ' Nothing is emitted when no field changed or there are no key fields. The insert path
        ' counts its own command inside InsertQuery, so no count is added here for it.
        If changes.Length > 0 AndAlso criteria.Length > 0 Then
            If insertInstead Then
                InsertQuery(tableData, tableRow)
            Else
                'otherwise Query must be updated
                MyBase.IncrementCommandCount()
                MyBase.TotalQuery.AppendFormat(CultureInfo.InvariantCulture, Me.UpdateCommandFormat, Me.QueryObject, changes.ToString, criteria.ToString)
            End If
        End If
    End Sub

    Public Sub DeleteQuery(ByVal loadedData(,) As Object, ByVal loadedRow As Integer) Implements gsqlcmd.IDbQueryBuilder.DeleteQuery
        If loadedData Is Nothing Then Throw New ArgumentNullException("loadedData")

        Dim criteria As New System.Text.StringBuilder

        For Each field As FieldBinding In Me.Fields
            If field.IsWhereField Then
                'WHERE part
                If criteria.Length > 0 Then criteria.Append(" AND ")
                criteria.Append(field.SqlName)
                criteria.Append(" = ")
                ' With loaded data, key values come from (row, LoadedColumn) and InverseArray is
                ' ignored; a key not loaded counts as NULL, as in UpdateQuery. Otherwise the
                ' passed array is the grid itself, and a key with a common value takes that value.
                If Me.HasLoadedData Then
                    criteria.Append(If(field.LoadedColumn < 1, "NULL", Me.Server.DataTypes.ExcelValueToSqlValue(loadedData(loadedRow, field.LoadedColumn), field.DataTypeProperties, field.IsNullable)))
                ElseIf field.TableColumn < 0 Then
                    criteria.Append(field.CommonSQLValue)
                ElseIf Me.InverseArray Then
                    criteria.Append(Me.Server.DataTypes.ExcelValueToSqlValue(loadedData(field.TableColumn, loadedRow), field.DataTypeProperties, field.IsNullable))
                Else
                    criteria.Append(Me.Server.DataTypes.ExcelValueToSqlValue(loadedData(loadedRow, field.TableColumn), field.DataTypeProperties, field.IsNullable))
                End If
            End If
        Next
        'If there are no loaded values, field = NULL is invalid syntax, changing it to field IS NULL
        criteria.Replace("= NULL", "IS NULL")

        ' Unlike UpdateQuery, this appends a statement on every call. {0} is the table name and
        ' {1} the criteria.
        MyBase.IncrementCommandCount()
        MyBase.TotalQuery.AppendFormat(CultureInfo.InvariantCulture, Me.DeleteCommandFormat, Me.QueryObject, criteria.ToString)
    End Sub

End Class
