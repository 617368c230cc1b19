' Builds a merge (upsert) script, or parameterized batch commands, that copies rows from a
' two-dimensional value array into one database table: rows whose key matches are updated and the
' rest are inserted. The constructor gives each field a role: insert, update, key (where) or
' skipped. GenerateSqlTemplates turns those roles into INSERT and UPDATE format strings, and in
' batch mode GenerateBatchTemplates turns them into parameter templates. InsertQuery is then
' called once per source row. It either queues per-row statements or adds the row to a UNION ALL
' select that is merged one group at a time. Query closes the last group and returns the script,
' while BatchCommands hands out the batch commands instead.
Imports System.Text
Imports System.Globalization

Public Class DbQueryBuilderTableMerge
    Inherits DbQueryBuilderBase
    Implements IDbQueryBuilder

    ''' <summary>
    ''' Per-field state built once in Initialize. SqlName is the server-formatted column name.
    ''' TableColumn is the source array column, or -1 when the value comes from CommonSQLValue
    ''' instead. The Is*Field flags decide which generated statements include the field.
    ''' </summary>
    Private Class FieldBinding
        Friend SqlName As String
        Friend DataTypeProperties As DbDataTypeProperties
        Friend TableColumn As Integer

        Friend Property CommonSQLValue As String
        Friend Property IsRequired As Boolean
        Friend Property IsNullable As Boolean
        Friend Property IsIdentity As Boolean

        Friend IsInsertField As Boolean
        Friend IsUpdateField As Boolean
        Friend IsWhereField As Boolean
        Friend IsInsertGuid As Boolean
        Friend IsSkipField As Boolean
        ''' <summary>
        ''' Composite format with {0} = column name and {1} = SQL literal. It is set only for
        ''' PostgreSQL; otherwise it stays Nothing and InsertQuery uses "{1} AS {0}".
        ''' </summary>
        Friend ValueFormat As String

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Guards Query so the final group and the total line are appended to TotalQuery only once,
    ''' however often Query is called.
    ''' </summary>
    Private IsCodeGenerated As Boolean = False
    Private BatchMode As Boolean
    Private _BatchCommands As IList(Of DbBatchCommand)
    ''' <summary>
    ''' When True, each source row produces its own INSERT, and its own UPDATE for IsUpdatedByRow.
    ''' When False, rows are collected into SelectSQL as one UNION ALL select and merged per group.
    ''' Initialize always sets both flags to the same value.
    ''' </summary>
    Private IsInsertedByRow As Boolean = True
    Private IsUpdatedByRow As Boolean = True
    ''' <summary>
    ''' InsertCommandFormat takes {0} = source select and, in non-batch row-by-row mode, {1} =
    ''' column list and {2} = value list. UpdateCommandFormat takes {0} = SET list and {1} = WHERE
    ''' list by row, or {0} = source select otherwise. Both stay Nothing when no field can be
    ''' inserted; the update template also stays Nothing when no key was found.
    ''' </summary>
    Private InsertCommandFormat As String
    Private UpdateCommandFormat As String
    Private FieldBindings As List(Of FieldBinding) = New List(Of FieldBinding)()
    ''' <summary>
    ''' Pending text of the current group. In row-by-row mode it holds finished INSERT statements;
    ''' in by-select mode it holds the UNION ALL select. It is flushed into TotalQuery when a group
    ''' fills and again by Query.
    ''' </summary>
    Private SelectSQL As StringBuilder = New StringBuilder()
    Private InsertBatchCommand As DbBatchCommand
    Private UpdateBatchCommand As DbBatchCommand

    ''' <summary>
    ''' Splits the combined object name into schema and name with DbSqlHelper, then runs the shared
    ''' initialization.
    ''' </summary>
    Public Sub New(ByVal server As DbServer, ByVal queryObject As String, ByVal fields As IEnumerable(Of IDbQueryBuilderField), ByVal fieldColumns As IDictionary(Of String, Integer), ByVal values As IDictionary(Of String, Object), ByVal useBatch As Boolean, ByVal singleLineSQL As Boolean, ByVal rowCount As Integer, ByVal insertIdentity As Boolean)
        MyBase.New(server)
        Dim objectSchema As String = Nothing
        Dim objectName As String = Nothing
        DbSqlHelper.ParseQueryObject(queryObject, objectSchema, objectName)
        Me.Initialize(server, objectSchema, objectName, fields, fieldColumns, values, useBatch, singleLineSQL, rowCount, insertIdentity)
    End Sub

    Public Sub New(ByVal server As DbServer, ByVal objectSchema As String, ByVal objectName As String, ByVal fields As IEnumerable(Of IDbQueryBuilderField), ByVal fieldColumns As IDictionary(Of String, Integer), ByVal values As IDictionary(Of String, Object), ByVal useBatch As Boolean, ByVal singleLineSQL As Boolean, ByVal rowCount As Integer, ByVal insertIdentity As Boolean)
        MyBase.New(server)
        Me.Initialize(server, objectSchema, objectName, fields, fieldColumns, values, useBatch, singleLineSQL, rowCount, insertIdentity)
    End Sub

    Private Sub Initialize(ByVal server As DbServer, ByVal objectSchema As String, ByVal objectName As String, ByVal fields As IEnumerable(Of IDbQueryBuilderField), ByVal fieldColumns As IDictionary(Of String, Integer), ByVal values As IDictionary(Of String, Object), ByVal useBatch As Boolean, ByVal singleLineSQL As Boolean, ByVal rowCount As Integer, ByVal insertIdentity As Boolean)
        If server Is Nothing Then
            Throw New ArgumentNullException("server")
        End If

        If fieldColumns Is Nothing Then
            Throw New ArgumentNullException("fieldColumns")
        End If

        ' Both merge-date spellings get the same timestamp unless the caller supplied them. A
        ' table column with either name and no source column therefore receives the sync time as a
        ' common value. The caller's dictionary is modified.
        If values IsNot Nothing Then
            Dim syncTime As DateTime = Now
            If Not values.ContainsKey("mergedate") Then
                values("mergedate") = syncTime
            End If
            If Not values.ContainsKey("merge_date") Then
                values("merge_date") = syncTime
            End If
        End If

        ' The server's preamble opens the script before any statement is added.
        Me.TotalQuery.Append(server.QueryPreamble)
        Me.BatchMode = useBatch
        ' Batch mode, SQL Server CE and single-line output always work row by row; otherwise the
        ' server's MergeBySelect setting chooses the UNION ALL form. The field loop below can
        ' still force row-by-row.
        If Me.BatchMode OrElse server.ServerType = DbServerType.SqlServerCE OrElse singleLineSQL Then
            Me.IsInsertedByRow = True
            Me.IsUpdatedByRow = True
        Else
            Me.IsInsertedByRow = Not server.MergeBySelect
            Me.IsUpdatedByRow = Not server.MergeBySelect
        End If
        Me.QueryObject = server.GetCanonicObject(objectSchema, objectName)

        Dim value As Object = Nothing
        Dim hasWhereField As Boolean = False
        Dim hasInsertField As Boolean = False
        Dim hasIdentityField As Boolean = False

        For Each field As IDbQueryBuilderField In fields
            Me.FieldBindings.Add(New FieldBinding())
            Dim binding As FieldBinding = Me.FieldBindings(Me.FieldBindings.Count - 1)
            ' Every template uses the name as decorated by the server's ColumnNameFormat.
            binding.SqlName = String.Format(CultureInfo.InvariantCulture, server.ColumnNameFormat, field.Name)
            binding.DataTypeProperties = field.DataTypeProperties
            binding.IsNullable = field.IsNullable
            binding.IsIdentity = field.IsIdentity
            binding.TableColumn = -1

            If server.ServerType = DbServerType.PostgreSQL Then
                ' PostgreSQL literals are cast to the column type as the server names it, with its
                ' length when it has one: "5::integer AS id" or "'ab'::character(3) AS c".
                binding.ValueFormat = "{1}::" & field.DataType & If(String.IsNullOrEmpty(field.MaxLength), "", "(" & field.MaxLength & ")") & " AS {0}"
            End If

            ' A field mapped to a source column reads its value from each row. Otherwise it takes
            ' a common value from values, or is skipped with NULL when neither source exists.
            Dim column As Integer
            If fieldColumns.TryGetValue(field.Name, column) Then
                ' Copy column to table in other data source
                binding.TableColumn = column
            Else
                ' Column is not defined in data source
                If values Is Nothing Then
                    binding.IsSkipField = True
                    binding.CommonSQLValue = "NULL"
                ElseIf values.TryGetValue(field.Name, value) Then
                    ' Query builder will set a common values instead of reading the value from the data source
                    binding.CommonSQLValue = server.DataTypes.ExcelValueToSqlValue(value, binding.DataTypeProperties, binding.IsNullable)
                Else
                    ' Column is undefined for this database object
                    binding.IsSkipField = True
                    binding.CommonSQLValue = "NULL"
                End If
            End If

            ' Computed columns and types flagged NotSupported or ImageType are never written. Of
            ' the rest, identity columns are inserted only when insertIdentity is set, primary
            ' keys are inserted but never updated, and all other fields are both inserted and
            ' updated.
            If field.IsComputed Then
                binding.IsSkipField = True
            Else
                If binding.DataTypeProperties IsNot Nothing Then
                    If binding.DataTypeProperties.ExcelType = DbExcelType.NotSupported _
                            OrElse binding.DataTypeProperties.ExcelType = DbExcelType.ImageType Then
                        binding.IsSkipField = True
                    End If
                End If

                If Not binding.IsSkipField Then
                    If field.IsIdentity Then
                        hasIdentityField = True
                        ' Inserting explicit identity values is reported to the base class through
                        ' HasInsertIdentity.
                        If insertIdentity Then
                            binding.IsInsertField = True
                            Me.HasInsertIdentity = True
                            hasInsertField = True
                        End If

                    ElseIf field.IsPrimaryKey Then
                        binding.IsInsertField = True
                        hasInsertField = True
                    Else
                        binding.IsInsertField = True
                        binding.IsUpdateField = True
                        hasInsertField = True
                    End If
                End If
            End If

            ' Key columns drive the join and WHERE clauses. A GUID-suitable key is also marked so
            ' that InsertQuery can create a new GUID for an empty cell; this marking happens even
            ' for a skipped field.
            If field.IsPrimaryKey Then
                If Not binding.IsSkipField Then
                    binding.IsWhereField = True
                    hasWhereField = True
                End If

                If server.DataTypes.IsGuidSuitable(field.DataType, field.MaxLength) Then
                    binding.IsInsertGuid = True
                End If
            End If

            ' A non-identity primary key is required: InsertQuery drops the whole row when its
            ' value converts to NULL.
            If field.IsPrimaryKey AndAlso Not field.IsIdentity Then
                binding.IsRequired = True
            End If

            ' Select statement should be written line by line if a field is populated by default values or may be null
            If binding.IsInsertField OrElse binding.IsUpdateField Then
                ' Leaving a non-nullable column out when its value is NULL, so the table default
                ' applies, needs a column list built per row. Only the row-by-row form has one, so
                ' a single such field switches the whole builder to it.
                If Not binding.IsWhereField AndAlso Not binding.IsNullable Then
                    Me.IsInsertedByRow = True
                    Me.IsUpdatedByRow = True
                End If
            End If

            binding = Nothing
        Next

        ' With nothing to insert, no template is made. Query then returns a comment line and
        ' InsertQuery does nothing. In batch mode no commands exist, HasData is False and
        ' BatchCommands is Nothing.
        If Not hasInsertField Then
            Return
        End If

        ' Update where clause doesn't contains values, inser where clause contains all fields
        If Not hasWhereField Then
            ' Try to use an identity key column as a update key
            If hasIdentityField Then
                ' An identity column becomes the key only if it was not skipped; setting
                ' hasWhereField then lets an UPDATE template be built.
                For Each field As FieldBinding In Me.FieldBindings
                    If field.IsIdentity AndAlso Not field.IsSkipField Then
                        field.IsWhereField = True
                        hasWhereField = True
                    End If
                Next
            End If
        End If
        ' As a last resort every insert column joins the key, so a row is inserted only when no
        ' existing row matches all of them. hasWhereField stays False, so no UPDATE template is
        ' produced.
        If Not hasWhereField Then
            For Each field As FieldBinding In Me.FieldBindings
                If field.IsInsertField Then
                    field.IsWhereField = True
                End If
            Next
        End If

        Me.GenerateSqlTemplates(hasWhereField)

        ' GenerateBatchTemplates formats the SQL templates, so it must run after
        ' GenerateSqlTemplates. Both commands are sized by rowCount.
        If useBatch Then
            Me.InsertBatchCommand = New DbBatchCommand(server, rowCount)
            ' Without a key no update template exists, so no update command is made either.
            If Not String.IsNullOrEmpty(Me.UpdateCommandFormat) Then Me.UpdateBatchCommand = New DbBatchCommand(server, rowCount)
            Me.GenerateBatchTemplates()
        End If
    End Sub

    ''' <summary>
    ''' Builds the INSERT template as an anti-join: source rows s are left-joined to the table t on
    ''' the key columns, and only rows where t's first key column IS NULL are inserted.
    ''' isUpdateGenerated decides whether an UPDATE template is built at all.
    ''' </summary>
    Private Sub GenerateSqlTemplates(ByVal isUpdateGenerated As Boolean)
        ' Generate SQL command templates for data table and SELECT command templates for Insert(Source) and Update(Source)
        Dim sbTable As StringBuilder = New StringBuilder()
        ' Set when a key column is not itself inserted, such as an identity key with
        ' insertIdentity off. The template then wraps the anti-join in an outer SELECT that keeps
        ' only the insert columns, while the inner select still carries the key for the join.
        Dim isSubquery As Boolean = False

        Dim sbInsertSelect As StringBuilder = New StringBuilder()
        Dim sbInsertWhere As StringBuilder = New StringBuilder()
        ' The IS NULL test on this first key column detects source rows without a match. At least
        ' one key exists here, because the constructor returns early when nothing can be inserted
        ' and otherwise makes every insert column a key.
        Dim firstWhere As String = Nothing
        Dim sbInsertFields As StringBuilder = New StringBuilder()
        Dim sbInsertValues As StringBuilder = New StringBuilder()
        Dim sbUpdateFields As StringBuilder = New StringBuilder()
        For i As Integer = 0 To Me.FieldBindings.Count - 1
            Dim binding As FieldBinding = Me.FieldBindings(i)
            If binding.IsSkipField Then Continue For

            If binding.IsInsertField Then
                If sbInsertFields.Length > 0 Then
                    sbInsertFields.Append(", ")
                End If
                sbInsertFields.Append(binding.SqlName)
                If sbInsertValues.Length > 0 Then
                    sbInsertValues.Append(", ")
                End If
                sbInsertValues.AppendFormat("s.{0}", binding.SqlName)
            End If

            If binding.IsInsertField OrElse binding.IsWhereField Then
                If sbInsertSelect.Length > 0 Then
                    sbInsertSelect.Append(", ")
                End If
                sbInsertSelect.AppendFormat("s.{0}", binding.SqlName)
                If Not binding.IsInsertField Then
                    isSubquery = True
                End If
            End If

            If binding.IsWhereField Then
                If sbInsertWhere.Length = 0 Then
                    firstWhere = binding.SqlName
                End If
                If sbInsertWhere.Length > 0 Then
                    sbInsertWhere.Append(" AND ")
                End If
                sbInsertWhere.AppendFormat("t.{0} = s.{0}", binding.SqlName)
            End If

            ' SqlServer cannot use alias in Update command
            If Not Me.IsUpdatedByRow AndAlso binding.IsUpdateField Then
                If sbUpdateFields.Length > 0 Then
                    sbUpdateFields.AppendLine()
                    sbUpdateFields.Append(", ")
                End If
                sbUpdateFields.AppendFormat("{0} = s.{0}", binding.SqlName)
            End If

            binding = Nothing
        Next

        ' For key id and column name in by-select mode (names undecorated) this yields "INSERT
        ' INTO T (id, name) SELECT s.id, s.name FROM ({0}) s LEFT OUTER JOIN T t ON t.id = s.id
        ' WHERE t.id IS NULL;".
        sbTable.AppendFormat("INSERT INTO {0}", Me.QueryObject)
        sbTable.Append(" (")
        ' A batch row is one parameterized command with every insert column, so only the script
        ' by row takes the lists of each row in {1} and {2}.
        If Me.IsInsertedByRow AndAlso Not Me.BatchMode Then
            sbTable.Append("{1}")
        Else
            sbTable.Append(sbInsertFields.ToString())
        End If
        sbTable.Append(")")
        If isSubquery Then
            sbTable.Append(" SELECT ")
            If Me.IsInsertedByRow AndAlso Not Me.BatchMode Then
                sbTable.Append("{2}")
            Else
                sbTable.Append(sbInsertValues.ToString())
            End If
            sbTable.Append(" FROM")
            sbTable.Append(" (")
        End If
        sbTable.Append(" SELECT ")
        ' Without the outer SELECT this list must match the row's column list in {1}.
        If Me.IsInsertedByRow AndAlso Not Me.BatchMode AndAlso Not isSubquery Then
            sbTable.Append("{2}")
        Else
            sbTable.Append(sbInsertSelect.ToString())
        End If
        sbTable.Append(" FROM")
        sbTable.Append(" (")
        sbTable.Append("{0}")
        ' For these server types a fixed dummy table is appended once, directly after the {0}
        ' source select.
        Select Case Me.Server.ServerType
            Case DbServerType.Oracle, DbServerType.NuoDB
                sbTable.Append(" FROM DUAL")

            Case DbServerType.DB2
                sbTable.Append(" FROM SYSIBM.SYSDUMMY1")
        End Select
        sbTable.Append(") s")
        sbTable.AppendFormat(" LEFT OUTER JOIN {0} t ON ", Me.QueryObject)
        sbTable.Append(sbInsertWhere.ToString())
        sbTable.Append(" WHERE")
        sbTable.AppendFormat(" t.{0} IS NULL", firstWhere)
        If isSubquery Then
            sbTable.Append(") s")
        End If
        sbTable.AppendLine(";")
        Me.InsertCommandFormat = sbTable.ToString()

        ' Without a key there is nothing to match rows on, so UpdateCommandFormat stays Nothing.
        If Not isUpdateGenerated Then
            Return
        End If

        Dim sbUpdate As StringBuilder = New StringBuilder()
        ' By row, InsertQuery or GenerateBatchTemplates fill the SET and WHERE lists for each row.
        ' Otherwise an UPDATE … FROM … INNER JOIN form takes the whole UNION ALL select as {0} and
        ' copies each update column from the matching source row s.
        If Me.IsUpdatedByRow Then
            sbUpdate.AppendFormat("UPDATE {0}", Me.QueryObject)
            sbUpdate.Append(" SET")
            sbUpdate.Append(" {0}")
            sbUpdate.Append(" WHERE")
            sbUpdate.AppendLine(" {1};")
        Else
            sbUpdate.AppendFormat("UPDATE {0}", Me.QueryObject)
            sbUpdate.AppendLine()
            sbUpdate.AppendLine("SET")
            sbUpdate.AppendLine(sbUpdateFields.ToString())
            sbUpdate.AppendLine("FROM")
            sbUpdate.AppendFormat("{0} t", Me.QueryObject)
            sbUpdate.AppendLine()
            sbUpdate.AppendLine("INNER JOIN (")
            sbUpdate.AppendLine("{0}")
            sbUpdate.AppendLine(") s ON")
            sbUpdate.Append(sbInsertWhere.ToString())
            sbUpdate.AppendLine(";")
        End If
        Me.UpdateCommandFormat = sbUpdate.ToString()
    End Sub

    ''' <summary>
    ''' Turns the field roles into parameterized commands. Each field read from the source becomes a
    ''' numbered placeholder bound to its source column through AddParameter, while each
    ''' common-value field is inlined as its SQL literal. Placeholders are numbered in the order
    ''' parameters are added, separately for each command.
    ''' </summary>
    Private Sub GenerateBatchTemplates()
        Dim sbInsert As StringBuilder = New StringBuilder()
        Dim sbUpdateSet As StringBuilder = New StringBuilder()
        Dim strValue As String
        Dim sbUpdateWhere As StringBuilder = New StringBuilder()
        For i As Integer = 0 To Me.FieldBindings.Count - 1
            Dim binding As FieldBinding = Me.FieldBindings(i)
            If binding.IsSkipField Then Continue For

            ' The source select carries the key columns too, as the template joins on them.
            If binding.IsInsertField OrElse binding.IsWhereField Then
                If binding.TableColumn >= 0 Then
                    Me.InsertBatchCommand.AddParameter(binding.SqlName, binding.DataTypeProperties, binding.TableColumn)
                    ' The doubled braces produce a literal placeholder; for example, the third
                    ' parameter added gives "{2}", which stays in SqlCommandFormat for
                    ' DbBatchCommand to fill.
                    strValue = String.Format(CultureInfo.InvariantCulture, "{{{0}}}", Me.InsertBatchCommand.Parameters.Count - 1)
                Else
                    strValue = binding.CommonSQLValue
                End If
                If sbInsert.Length = 0 Then
                    sbInsert.Append("SELECT ")
                Else
                    sbInsert.Append(", ")
                End If
                sbInsert.AppendFormat(CultureInfo.InvariantCulture, "{1} AS {0}", binding.SqlName, strValue)
            End If
        Next
        ' The select text is passed as an argument, not as the format, so its placeholders survive
        ' String.Format unchanged. In batch mode the template holds explicit column lists and only
        ' {0}.
        Me.InsertBatchCommand.SqlCommandFormat = String.Format(CultureInfo.InvariantCulture, Me.InsertCommandFormat, sbInsert.ToString())
        If Me.UpdateBatchCommand Is Nothing Then Return

        ' Update parameters are numbered from zero again: SET fields first, then key fields. For
        ' key id in source column 0 and name in column 1, this gives "UPDATE T SET name = {0}
        ' WHERE id = {1};" while the insert select is "SELECT {0} AS id, {1} AS name".
        For i As Integer = 0 To Me.FieldBindings.Count - 1
            Dim binding As FieldBinding = Me.FieldBindings(i)
            If binding.IsSkipField Then Continue For

            If binding.IsUpdateField Then
                If binding.TableColumn >= 0 Then
                    Me.UpdateBatchCommand.AddParameter(binding.SqlName, binding.DataTypeProperties, binding.TableColumn)
                    strValue = String.Format(CultureInfo.InvariantCulture, "{{{0}}}", Me.UpdateBatchCommand.Parameters.Count - 1)
                Else
                    strValue = binding.CommonSQLValue
                End If
                If sbUpdateSet.Length > 0 Then
                    sbUpdateSet.AppendLine()
                    sbUpdateSet.Append(", ")
                End If
                sbUpdateSet.AppendFormat(CultureInfo.InvariantCulture, "{0} = {1}", binding.SqlName, strValue)
            End If
        Next

        For i As Integer = 0 To Me.FieldBindings.Count - 1
            Dim binding As FieldBinding = Me.FieldBindings(i)
            If binding.IsSkipField Then Continue For

            If binding.IsWhereField Then
                If binding.TableColumn >= 0 Then
                    Me.UpdateBatchCommand.AddParameter(binding.SqlName, binding.DataTypeProperties, binding.TableColumn)
                    strValue = String.Format(CultureInfo.InvariantCulture, "{{{0}}}", Me.UpdateBatchCommand.Parameters.Count - 1)
                Else
                    strValue = binding.CommonSQLValue
                End If
                If sbUpdateWhere.Length > 0 Then
                    sbUpdateWhere.AppendLine()
                    sbUpdateWhere.Append(" AND ")
                End If
                sbUpdateWhere.AppendFormat(CultureInfo.InvariantCulture, "{0} = {1}", binding.SqlName, strValue)
            End If
        Next
        Me.UpdateBatchCommand.SqlCommandFormat = String.Format(CultureInfo.InvariantCulture, Me.UpdateCommandFormat, sbUpdateSet.ToString(), sbUpdateWhere.ToString())
    End Sub

    ''' <summary>
    ''' Returns Nothing in batch mode, where BatchCommands carries the work instead.
    ''' </summary>
    Public Overloads Function Query() As String Implements IDbQueryBuilder.Query
        If Me.BatchMode Then Return Nothing
        If String.IsNullOrEmpty(Me.InsertCommandFormat) Then
            Return "-- There are no common columns in source and database tables"
        End If

        ' Close dangling query
        If Not Me.IsCodeGenerated Then
            Me.IsCodeGenerated = True
            If Not Me.IsUpdatedByRow AndAlso Not String.IsNullOrEmpty(Me.UpdateCommandFormat) Then
                Me.TotalQuery.AppendFormat(Me.UpdateCommandFormat, Me.SelectSQL.ToString())
            End If
            ' By row, SelectSQL already holds finished INSERT statements; otherwise it is the
            ' UNION ALL select placed into the template's {0}.
            If Not Me.IsInsertedByRow Then
                Me.TotalQuery.AppendFormat(Me.InsertCommandFormat, Me.SelectSQL.ToString())
            Else
                Me.TotalQuery.Append(Me.SelectSQL.ToString())
            End If
            Me.TotalQuery.AppendFormat(CultureInfo.InvariantCulture, Me.Server.PrintTotalFormat, Me.TotalCount)
        End If

        Return MyBase.Query()
    End Function

    ''' <summary>
    ''' Rows per script group, stored in the base class; InsertQuery reads BaseGroupSize to decide
    ''' when to flush.
    ''' </summary>
    Public Overloads Property GroupSize As Integer Implements IDbQueryBuilder.GroupSize
        Get
            Return MyBase.BaseGroupSize
        End Get
        Set(ByVal value As Integer)
            MyBase.BaseGroupSize = value
        End Set
    End Property

    Public ReadOnly Property BatchCommands As IList(Of DbBatchCommand) Implements IDbQueryBuilder.BatchCommands
        Get
            ' The update command, if there is one, is listed before the insert command, the
            ' same order the script uses. The list is built once and then reused.
            If Me._BatchCommands Is Nothing AndAlso Me.InsertBatchCommand IsNot Nothing Then
                Me._BatchCommands = New List(Of DbBatchCommand)()
                If Me.UpdateBatchCommand IsNot Nothing Then Me._BatchCommands.Add(Me.UpdateBatchCommand)
                Me._BatchCommands.Add(Me.InsertBatchCommand)
            End If
            Return Me._BatchCommands
        End Get
    End Property

    ''' <summary>
    ''' Once any row is accepted SelectSQL is never empty again, because every flush is followed by
    ''' appending the current row. In batch mode the insert command's row count decides.
    ''' </summary>
    Public Overloads Function HasData() As Boolean Implements IDbQueryBuilder.HasData
        Return Not (Me.SelectSQL.Length <= 0 AndAlso (Me.InsertBatchCommand Is Nothing OrElse Me.InsertBatchCommand.RowCount <= 0))
    End Function

    ''' <summary>
    ''' Adds one source row; tableRow indexes the first dimension of tableData, or the second when
    ''' InverseArray is set. The row is dropped when a required key is NULL, when a non-nullable
    ''' non-identity key is NULL in row-by-row mode, or when no source cell gives a non-NULL value.
    ''' </summary>
    Public Overloads Sub InsertQuery(ByVal tableData As Object(,), ByVal tableRow As Integer) Implements IDbQueryBuilder.InsertQuery
        If tableData Is Nothing Then
            Throw New ArgumentNullException("tableData")
        End If

        ' In batch mode each row goes to both commands unchanged, to those that exist; the
        ' NULL-key and empty-row checks below are not applied.
        If Me.BatchMode Then
            Me.InsertBatchCommand?.AddData(tableData, tableRow)
            Me.UpdateBatchCommand?.AddData(tableData, tableRow)
            Return
        End If
        ' No template means no field could be inserted.
        If String.IsNullOrEmpty(Me.InsertCommandFormat) Then Return
        Dim hasSourceValue As Boolean = False

        Dim sbInsertSelect As StringBuilder = New StringBuilder()
        Dim sbInsertFields As StringBuilder = New StringBuilder()
        Dim sbInsertValues As StringBuilder = New StringBuilder()
        Dim sbUpdateFields As StringBuilder = New StringBuilder()
        Dim sbUpdateWhere As StringBuilder = New StringBuilder()
        Dim hasNullIdentity As Boolean = False
        Dim strValue As String = Nothing
        Dim value As Object = Nothing
        For i As Integer = 0 To Me.FieldBindings.Count - 1
            Dim binding As FieldBinding = Me.FieldBindings(i)
            If binding.IsSkipField Then Continue For

            strValue = Nothing
            If binding.TableColumn >= 0 Then
                value = Nothing
                If Me.InverseArray Then
                    value = tableData(binding.TableColumn, tableRow)
                Else
                    value = tableData(tableRow, binding.TableColumn)
                End If

                ' An empty cell of a GUID-suitable key receives a freshly generated Guid, so the
                ' row still carries a key value.
                If value Is Nothing AndAlso binding.IsInsertGuid Then
                    value = Guid.NewGuid()
                End If

                strValue = Me.Server.DataTypes.ExcelValueToSqlValue(value, binding.DataTypeProperties, binding.IsNullable)

                ' Only non-NULL values from source columns count; common values alone never make a
                ' row worth writing.
                If Not String.Equals(strValue, "NULL", StringComparison.Ordinal) Then
                    hasSourceValue = True
                End If
            Else
                strValue = binding.CommonSQLValue
            End If

            If binding.IsRequired AndAlso String.Equals(strValue, "NULL", StringComparison.Ordinal) Then
                ' Skip line if primary key is NULL
                Return
            End If

            ' A NULL for a non-nullable column is left out of this row's column list so the table
            ' default applies; this per-row list is why such fields force row-by-row mode.
            If binding.IsInsertField Then
                If binding.IsNullable OrElse Not String.Equals(strValue, "NULL", StringComparison.Ordinal) Then
                    If sbInsertFields.Length > 0 Then
                        sbInsertFields.Append(", ")
                    End If
                    sbInsertFields.Append(binding.SqlName)
                    If sbInsertValues.Length > 0 Then
                        sbInsertValues.Append(", ")
                    End If
                    sbInsertValues.AppendFormat("s.{0}", binding.SqlName)
                End If
            End If

            ' The source select keeps every insert and key column, NULLs included, because the
            ' join and the {2} list refer to them by alias. For id 5 and name ab it reads like
            ' "SELECT 5 AS id, 'ab' AS name".
            If binding.IsInsertField OrElse binding.IsWhereField Then
                If sbInsertSelect.Length = 0 Then
                    sbInsertSelect.Append("SELECT ")
                Else
                    sbInsertSelect.Append(", ")
                End If
                If binding.ValueFormat Is Nothing Then
                    sbInsertSelect.AppendFormat(CultureInfo.InvariantCulture, "{1} AS {0}", binding.SqlName, strValue)
                Else
                    sbInsertSelect.AppendFormat(CultureInfo.InvariantCulture, binding.ValueFormat, binding.SqlName, strValue)
                End If
            End If

            ' In by-select mode the UPDATE comes from the template and SelectSQL, so the per-row
            ' SET and WHERE lists and the NULL-key check below are not built.
            If Not Me.IsUpdatedByRow Then Continue For

            ' SqlServer cannot use alias in Update command
            If binding.IsUpdateField Then
                If binding.IsNullable OrElse Not String.Equals(strValue, "NULL", StringComparison.Ordinal) Then
                    If sbUpdateFields.Length > 0 Then
                        sbUpdateFields.Append(", ")
                    End If
                    sbUpdateFields.AppendFormat(CultureInfo.InvariantCulture, "{0} = {1}", binding.SqlName, strValue)
                End If
            End If

            ' A NULL in a non-nullable key cannot match an existing row. A NULL identity only
            ' suppresses the UPDATE, while any other such key drops the row, INSERT included.
            If binding.IsWhereField Then
                If Not binding.IsNullable AndAlso String.Equals(strValue, "NULL", StringComparison.Ordinal) Then
                    If binding.IsIdentity Then
                        hasNullIdentity = True
                    Else
                        Return
                    End If
                End If
                If sbUpdateWhere.Length > 0 Then
                    sbUpdateWhere.Append(" AND ")
                End If
                sbUpdateWhere.AppendFormat(CultureInfo.InvariantCulture, "{0} = {1}", binding.SqlName, strValue)
            End If
        Next
        ' Every early return happens before TotalCount rises, so dropped rows never count toward
        ' groups or the total.
        If Not hasSourceValue Then Return

        Me.TotalCount += 1
        ' Groups are cut every GroupSize counted rows (1000 by default). When the 1001st row
        ' arrives (TotalCount = 1001), rows 1 to 1000 are flushed, and the current row then
        ' starts the next group. A size of zero or less never splits.
        If Me.BaseGroupSize > 0 AndAlso (Me.TotalCount - 1) Mod Me.BaseGroupSize = 0 AndAlso Me.TotalCount > 1 Then
            ' By row, the group's UPDATE statements are already in TotalQuery, so only a
            ' terminator is added; by select, the group's UPDATE is built now from SelectSQL. The
            ' group's INSERTs follow, so within each group all updates come before inserts.
            If Me.IsUpdatedByRow Then
                Me.TotalQuery.Append(Me.Server.ScriptGroupTerminator)
            Else
                If Not String.IsNullOrEmpty(Me.UpdateCommandFormat) Then
                    Me.TotalQuery.AppendFormat(Me.UpdateCommandFormat, Me.SelectSQL.ToString())
                End If
                Me.TotalQuery.Append(Me.Server.ScriptGroupTerminator)
            End If
            If Me.IsInsertedByRow Then
                Me.TotalQuery.Append(Me.SelectSQL.ToString())
                Me.TotalQuery.Append(Me.Server.ScriptGroupTerminator)
            Else
                Me.TotalQuery.AppendFormat(CultureInfo.InvariantCulture, Me.InsertCommandFormat, Me.SelectSQL.ToString(), sbInsertFields.ToString(), sbInsertValues.ToString())
                Me.TotalQuery.Append(Me.Server.ScriptGroupTerminator)
            End If
            Me.SelectSQL.Clear()
        End If

        ' By row, this row's finished INSERT is queued in SelectSQL while its UPDATE goes straight
        ' into TotalQuery. By select, the row becomes one more UNION ALL branch.
        If Me.IsInsertedByRow Then
            Me.SelectSQL.AppendFormat(CultureInfo.InvariantCulture, Me.InsertCommandFormat, sbInsertSelect.ToString(), sbInsertFields.ToString(), sbInsertValues.ToString())
        Else
            If Me.SelectSQL.Length > 0 Then
                Me.SelectSQL.AppendLine()
                Me.SelectSQL.Append("UNION ALL ")
            End If
            Me.SelectSQL.Append(sbInsertSelect.ToString())
        End If

        ' hasNullIdentity suppresses the update when the identity key is NULL, and a row with nothing
        ' to set gets no update either; the INSERT for the row was already queued above.
        If Not String.IsNullOrEmpty(Me.UpdateCommandFormat) AndAlso Not hasNullIdentity AndAlso Me.IsUpdatedByRow AndAlso sbUpdateFields.Length > 0 Then
            Me.TotalQuery.AppendFormat(CultureInfo.InvariantCulture, Me.UpdateCommandFormat, sbUpdateFields.ToString(), sbUpdateWhere.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the four-argument overload, which always throws.
    ''' </summary>
    Public Overloads Sub UpdateQuery(ByVal tableData As Object(,), ByVal tableRow As Integer) Implements IDbQueryBuilder.UpdateQuery
        Me.UpdateQuery(tableData, tableRow, Nothing, 0)
    End Sub

    ''' <summary>
    ''' Updates are produced by InsertQuery's merge; a separate update request always throws
    ''' UnsupportedDbFeaturesException with the server type.
    ''' </summary>
    Public Overloads Sub UpdateQuery(ByVal tableData As Object(,), ByVal tableRow As Integer, ByVal loadedData As Object(,), ByVal loadedRow As Integer) Implements IDbQueryBuilder.UpdateQuery
        Throw New UnsupportedDbFeaturesException(Me.Server.ServerType)
    End Sub

    ''' <summary>
    ''' Row deletion is not offered by this builder and always throws.
    ''' </summary>
    Public Overloads Sub DeleteQuery(ByVal loadedData As Object(,), ByVal loadedRow As Integer) Implements IDbQueryBuilder.DeleteQuery
        Throw New UnsupportedDbFeaturesException(Me.Server.ServerType)
    End Sub


    ''' <summary>
    ''' When True, tableData is read as (column, row) instead of (row, column).
    ''' </summary>
    Private _InverseArray As Boolean

    Public Property InverseArray As Boolean Implements IDbQueryBuilder.InverseArray
        Get
            Return Me._InverseArray
        End Get
        Set(ByVal value As Boolean)
            Me._InverseArray = value
        End Set
    End Property

End Class
