' Turns a delimited text file into SQL scripts in two ways. MakeCreate reads the file into CsvData
' and has GetFields infer one DbCreateTableFieldInfo per kept column through GetField and
' GetDbType. It then settles on a single primary key and writes a CREATE TABLE script. MakeInserts
' reads and cleans the file the same way, resolves the target table, view, routine or SQL code
' file through a connection, and picks a query builder for it. It feeds that builder each data row
' as an insert, update, delete or merge. Both treat index 0 of the data array's second dimension
' as the field-name row and indexes from 1 upward as data rows.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

'''<summary>
''' Class to generate SQL from CSV.
'''</summary>
Public NotInheritable Class CsvToInsert
    Private Sub New()
        'prevent instantiation
    End Sub

    ''' <summary>
    ''' Writes text to the console, switching Console.OutputEncoding only when a different code page
    ''' is requested. The Finally block restores the previous encoding even if Write throws, so
    ''' later console output keeps its encoding. A Nothing encoding or a matching code page writes
    ''' directly.
    ''' </summary>
    Private Shared Sub ConsoleWrite(ByVal text As String, ByVal outputEncoding As Encoding)
        If outputEncoding Is Nothing OrElse Console.OutputEncoding.CodePage = outputEncoding.CodePage Then
            Console.Write(text)
        Else
            Dim currentOutputEncoding = Console.OutputEncoding
            Console.OutputEncoding = outputEncoding
            Try
                Console.Write(text)
            Finally
                Console.OutputEncoding = currentOutputEncoding
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps a CLR type to a column type for the server's dialect by comparing the type's full name.
    ''' Only DateTime, Int32 and Double get specific types, and every other type, such as String,
    ''' falls back to a 255-length text type of that dialect. A server type not listed keeps the
    ''' initial varchar(255). Example: Double on Oracle gives BINARY_FLOAT.
    ''' </summary>
    Friend Shared Function GetDbType(ByVal server As DbServer, ByVal t As Type) As String
        Dim r = "varchar(255)"

        Select Case server.ServerType
            Case DbServerType.SqlServer, DbServerType.SqlServerCE
                Select Case t.ToString()
                    Case "System.DateTime"
                        r = "datetime"
                    Case "System.Int32"
                        r = "int"
                    Case "System.Double"
                        r = "float"
                    Case Else
                        r = "nvarchar(255)"
                End Select

            Case DbServerType.MySql
                Select Case t.ToString()
                    Case "System.DateTime"
                        r = "datetime"
                    Case "System.Int32"
                        r = "int"
                    Case "System.Double"
                        r = "float"
                    Case Else
                        r = "varchar(255)"
                End Select

            Case DbServerType.Oracle
                Select Case t.ToString()
                    Case "System.DateTime"
                        r = "TIMESTAMP(0)"
                    Case "System.Int32"
                        r = "NUMBER"
                    Case "System.Double"
                        r = "BINARY_FLOAT"
                    Case Else
                        r = "VARCHAR2(255)"
                End Select

            Case DbServerType.DB2
                Select Case t.ToString()
                    Case "System.DateTime"
                        r = "TIMESTAMP(0)"
                    Case "System.Int32"
                        r = "INTEGER"
                    Case "System.Double"
                        r = "DOUBLE"
                    Case Else
                        r = "VARCHAR(255)"
                End Select

            Case DbServerType.NuoDB
                Select Case t.ToString()
                    Case "System.DateTime"
                        r = "timestamp"
                    Case "System.Int32"
                        r = "int"
                    Case "System.Double"
                        r = "double"
                    Case Else
                        r = "varchar(255)"
                End Select

        End Select

        Return r
    End Function

    ''' <summary>
    ''' Infers type and key flags for one column by scanning its data rows. The type is the runtime
    ''' type of the first non-Nothing value, and a column is a key candidate only if no value is
    ''' Nothing or repeated. A Double column whose values are all whole numbers becomes Integer, and
    ''' such a key also becomes an identity. Example: 1.0, 2.0, 3.0 gives Integer, key and identity,
    ''' while 1.0, 1.0 gives Integer without a key. With no data rows at all, the column stays
    ''' String and is still marked as a key.
    ''' </summary>
    Friend Shared Sub GetField(ByVal csv As CsvData, ByVal server As DbServer, ByVal field As DbCreateTableFieldInfo,
                               ByVal column As Integer)
        Dim values As New HashSet(Of Object)()

        Dim maybePrimaryKey = True
        Dim first = True
        Dim maybeDouble = False
        Dim maybeInt = True

        ' Kept when every value in the column is Nothing.
        field.SystemType = GetType(String)
        ' Index 0 holds the field names, so the scan starts at 1.
        For i = 1 To csv.Data.GetLength(1) - 1
            Dim val = csv.Data(column, i)

            ' One missing value is enough to rule out a key for the whole column.
            If val Is Nothing Then
                maybePrimaryKey = False
                Continue For
            End If
            If first Then
                first = False
                ' Later values of other types do not change SystemType; only the Double-to-Integer
                ' narrowing below can.
                field.SystemType = val.GetType()

                If TypeOf val Is Double Then
                    maybeDouble = True
                End If
            End If
            ' Integer narrowing is only tried when the first value was a Double. After that,
            ' any non-Double value or any fractional value, such as 2.5, keeps the column Double.
            If maybeDouble Then
                If maybeInt Then
                    If Not TypeOf val Is Double Then
                        maybeInt = False
                    Else
                        ' NaN, infinity and values outside the Long range keep it Double too.
                        If CDbl(val) <> Math.Floor(CDbl(val)) OrElse Math.Abs(CDbl(val)) >= Long.MaxValue Then
                            maybeInt = False
                        End If
                    End If
                End If
            End If
            If Not maybePrimaryKey Then
                Continue For
            End If
            ' Duplicates are found by Object equality of the boxed values, so two Double 1.0
            ' values match while a Double and a String never do.
            If values.Contains(val) Then
                maybePrimaryKey = False
            Else
                values.Add(val)
            End If
        Next
        If maybePrimaryKey Then
            field.IsPrimaryKey = True
        End If
        ' Identity is given only to keys narrowed from Double to Integer, so a String, DateTime or
        ' Int32 key never becomes an identity here.
        If field.SystemType Is GetType(Double) Then
            If maybeInt Then
                field.SystemType = GetType(Integer)
                If field.IsPrimaryKey Then
                    field.IsIdentity = True
                End If
            End If
        End If
        ' DataType is set last so that it reflects the narrowed type.
        field.DataType = GetDbType(server, field.SystemType)
    End Sub

    ''' <summary>
    ''' Builds the field list in FieldNames order, skipping fields flagged as skipped. It then trims
    ''' the key flags so that, when any field remains, exactly one primary key is left. With no
    ''' candidate, a leading ID identity column is added. With several candidates, a single identity
    ''' key wins; otherwise the first candidate in list order, or the first identity key, is kept.
    ''' </summary>
    Friend Shared Sub GetFields(ByVal csv As CsvData, ByVal server As DbServer, ByVal fields As List(Of DbCreateTableFieldInfo))
        For j = 0 To csv.FieldNames.Count - 1
            Dim fieldName = csv.FieldNames(j)
            If csv.FieldSkipped(fieldName) Then
                Continue For
            End If
            Dim field = New DbCreateTableFieldInfo() With {
                .FieldName = fieldName
            }
            GetField(csv, server, field, csv.FieldColumns(fieldName))
            fields.Add(field)
        Next

        ' With no kept fields, no ID column is added and the list stays empty.
        If fields.Count = 0 Then
            Return
        End If

        Dim keyCount = 0
        Dim identityCount = 0
        For Each field In fields
            ' _RowNum is never a key, even when its values are unique. Clearing it here,
            ' before counting, keeps it out of keyCount and identityCount.
            If String.Equals(field.FieldName, "_RowNum", StringComparison.OrdinalIgnoreCase) Then
                field.IsPrimaryKey = False
                field.IsIdentity = False
            End If
            If field.IsPrimaryKey Then
                keyCount += 1
            End If
            If field.IsIdentity Then
                identityCount += 1
            End If
        Next

        If keyCount = 0 Then
            Dim primaryKey = New DbCreateTableFieldInfo() With {
                .FieldName = "ID",
                .SystemType = GetType(Integer)
            }

            primaryKey.DataType = GetDbType(server, primaryKey.SystemType)
            primaryKey.IsPrimaryKey = True
            primaryKey.IsIdentity = True

            ' Inserted at index 0 so that the generated key column leads the table.
            fields.Insert(0, primaryKey)
        ElseIf keyCount <> 1 Then
            ' Because identity implies key, identityCount = 1 leaves exactly that one identity
            ' field as the key.
            If identityCount = 1 Then
                'Clear primary key flag for all fields except identity
                For Each field In fields
                    If field.IsPrimaryKey AndAlso Not field.IsIdentity Then
                        field.IsPrimaryKey = False
                    End If
                Next
            ElseIf identityCount = 0 Then
                'Keep just one primary key field, and clear primary key flag for all other fields
                Dim keep = False
                For Each field In fields
                    ' The first key in list order is kept, and every later key is cleared.
                    If field.IsPrimaryKey AndAlso Not keep Then
                        keep = True
                    ElseIf field.IsPrimaryKey Then
                        field.IsPrimaryKey = False
                    End If
                Next
            Else
                'Keep just one primary key field, and clear primary key flag for all other fields
                Dim keep = False
                For Each field In fields
                    ' With several identity keys, the first one is kept. Every other key loses
                    ' both flags, including a non-identity key that comes before it.
                    If field.IsPrimaryKey AndAlso field.IsIdentity AndAlso Not keep Then
                        keep = True
                    ElseIf field.IsPrimaryKey Then
                        field.IsPrimaryKey = False
                        field.IsIdentity = False
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a CREATE TABLE script inferred from the CSV file. The table argument may carry a
    ''' schema, which DbSqlHelper.ParseQueryObject splits out, and the inferred field list is handed
    ''' to the server's CREATE TABLE generator.
    ''' </summary>
    Friend Shared Sub MakeCreate(ByVal srcFileName As String, ByVal outFileName As String, ByVal fmtFileName As String,
                                 ByVal tableName As String, ByVal server As DbServer, ByVal inputSeparator As String,
                                 ByVal inputEncoding As Encoding, ByVal outputEncoding As Encoding)
        If server Is Nothing Then
            Throw New ArgumentNullException("server")
        End If
        If srcFileName Is Nothing Then
            Throw New ArgumentNullException("srcFileName")
        End If

        Dim csv = New CsvData(srcFileName, fmtFileName, inputEncoding, inputSeparator)
        ' Cleaning runs before inference so that GetFields sees the cleaned values.
        csv.CleanData()

        Dim fields = New List(Of DbCreateTableFieldInfo)()
        GetFields(csv, server, fields)

        Dim schema As String = Nothing
        Dim table As String = Nothing

        DbSqlHelper.ParseQueryObject(tableName, schema, table)
        ' With no /table, the table takes the name of the CSV file.
        If String.IsNullOrEmpty(table) Then table = Path.GetFileNameWithoutExtension(srcFileName)

        Dim sql = server.GenerateCreateTableSql(schema, table, False, True, fields, 0)
        ' A bare name has no schema: the empty quoted schema and its dot are dropped.
        ' The message lines name the objects unquoted, as in "-- print Table .data has been created".
        If String.IsNullOrEmpty(schema) Then
            sql = sql.Replace(String.Format(Globalization.CultureInfo.InvariantCulture, server.ObjectNameFormat, "") & ".", "")
            ' (?m) makes ^ match at each line start. Only lines that begin with the print command,
            ' a space, one word and a space lose the dot that follows, and $1 keeps the text
            ' before it.
            sql = RegularExpressions.Regex.Replace(sql, "(?m)^(" & RegularExpressions.Regex.Escape(server.ScriptPrintCommand) & " \w+ )\.", "$1")
        End If
        CommandLine.WriteAllText(outFileName, sql, outputEncoding)
    End Sub

    ''' <summary>
    ''' The operation applied to each data row. Merge rows still go through InsertQuery below; the
    ''' merge builder chosen for tables and views is what shapes that output.
    ''' </summary>
    Friend Enum CsvOperation As Integer
        Insert = 0
        Update
        Delete
        Merge
    End Enum

    ''' <summary>
    ''' Produces a data script for an existing database object or a SQL code file. It reads and
    ''' cleans the CSV, resolves the target through the connection string, and chooses a builder by
    ''' object type. It sends every data row to that builder and writes the builder's query text
    ''' with the output encoding.
    ''' </summary>
    Friend Shared Sub MakeInserts(
        ByVal connectionString As String,
        ByVal srcFileName As String,
        ByVal outFileName As String,
        ByVal fmtFileName As String,
        ByVal table As String,
        ByVal operation As CsvOperation,
        ByVal insertIdentity As Boolean,
        ByVal insertNulls As Boolean,
        ByVal singleLineSQL As Boolean,
        ByVal groupSize As Integer,
        ByVal inputSeparator As String,
        ByVal inputEncoding As Encoding,
        ByVal outputEncoding As Encoding,
        ByVal formatter As OutputFormatter)

        If connectionString Is Nothing Then
            Throw New ArgumentNullException("connectionString")
        End If
        If srcFileName Is Nothing Then
            Throw New ArgumentNullException("srcFileName")
        End If
        If String.IsNullOrEmpty(table) Then
            Throw New ArgumentNullException(My.Resources.TableRequired)
        End If

        Dim csv = New CsvData(srcFileName, fmtFileName, inputEncoding, inputSeparator)
        csv.CleanData()

        ' Row 0 is the header, so more than 499 data rows require the registry check below to
        ' pass. When the check fails, Data is shrunk and an exception is thrown.
        If csv.Data.GetLength(1) > 500 Then 'includes names
            If DbRegRegistry.IsCodeOK() Then
                Select Case New PCode(DbRegRegistry.ProductCode).Product
                    Case 152, 153
                        'Enterprise
                    Case Else
                        csv.Data = New Object(csv.Data.GetLength(0) - 1, 500) {} 'for GC
                        Throw New ArgumentException(My.Resources.EnterpriseEditionRequired)
                End Select
            Else
                csv.Data = New Object(csv.Data.GetLength(0) - 1, 500) {} 'for GC
                Throw New ArgumentException(My.Resources.EnterpriseEditionRequired)
            End If
        End If

        Dim provider As DbProvider = Nothing
        ' ParseConnectionString fills provider by reference, and its ProviderName configures the
        ' connection.
        SqlExec.ParseConnectionString(connectionString, provider)

        Dim conn = New DbObjectConnection()
        conn.SetConnectionString(provider.ProviderName, connectionString)

        Dim objInfo = New DbObjectInfo()
        Dim fields = New List(Of DbFieldInfo)()
        Dim params = New List(Of DbParameterInfo)()

        ' A table argument naming an existing file is read as SQL code, with inputEncoding when
        ' one is given, instead of being looked up as a database object.
        If IO.File.Exists(table) Then
            objInfo.ObjectType.TypeName = "CODE"
            If inputEncoding Is Nothing Then
                objInfo.ObjectCode = IO.File.ReadAllText(table)
            Else
                objInfo.ObjectCode = IO.File.ReadAllText(table, inputEncoding)
            End If
        Else
            ' Otherwise the name is resolved in the database. Loaded fields or parameters are tied
            ' to this connection for the builders.
            objInfo.SetQueryObject(table)

            Dim objFactory = New DbObjectFactoryDefault()
            Dim loader = CType(DataLoader.GetDataLoader(conn, objFactory, Nothing), DatabaseLoader)
            Dim opLoadInfo = loader.LoadObjectInfo(Nothing, objInfo.ObjectSchema, objInfo.ObjectName, objInfo)

            ' A failed load reports the last execution message, and a Nothing type name means the
            ' object was not found.
            If Not opLoadInfo Then
                Throw New InvalidOperationException(DbLastExecuteStatus.LastMessage)
            ElseIf objInfo.ObjectType.TypeName Is Nothing Then
                Throw New ArgumentException(String.Format(Globalization.CultureInfo.InvariantCulture, My.Resources.DatabaseObjectNotExists, table))
            ElseIf objInfo.ObjectType.IsDbTableOrView Then
                If Not loader.LoadFields(objInfo.ObjectSchema, objInfo.ObjectName, Nothing, objInfo.ObjectType, fields) Then
                    Throw New InvalidOperationException(DbLastExecuteStatus.LastMessage)
                End If

                For Each f In fields
                    f.Connection = conn
                Next
            ElseIf objInfo.ObjectType.IsDbRoutine Then
                If Not loader.LoadParameters(objInfo.ObjectSchema, objInfo.ObjectName, params) Then
                    Throw New InvalidOperationException(DbLastExecuteStatus.LastMessage)
                End If

                For Each p In params
                    p.Connection = conn
                Next
            Else
                Throw New ArgumentException(String.Format(Globalization.CultureInfo.InvariantCulture, My.Resources.UnsupportedDatabaseObject, objInfo.ObjectType))
            End If
        End If

        Dim server = conn.Provider.Server
        Dim builder As IDbQueryBuilder
        ' Tables and views get a merge builder for Merge and a plain table builder for everything
        ' else; only the plain builder receives InsertNulls.
        If objInfo.ObjectType.IsDbTableOrView Then
            If operation = CsvOperation.Merge Then
                builder = New DbQueryBuilderTableMerge(server, table, fields, csv.FieldColumns,
                    formatter.CommandValues, False, singleLineSQL, csv.Data.GetLength(1), insertIdentity)
            Else
                builder = New DbQueryBuilderTable(server, table, fields, csv.FieldColumns,
                    Nothing, formatter.CommandValues, insertIdentity)
                CType(builder, DbQueryBuilderTable).InsertNulls = insertNulls
            End If
        ElseIf objInfo.ObjectType.IsDbRoutine Then
            ' For routines, the requested operation is replaced by Insert, so the loop below calls
            ' InsertQuery for each row.
            operation = CsvOperation.Insert
            Dim src = New DbQueryBuilderTableProcedure(server, conn.Provider.ExecuteFormat(objInfo.ObjectType.TypeName),
            server.GetQueryObject(objInfo.ObjectSchema, objInfo.ObjectName), objInfo.ObjectType.TypeName, params,
            csv.FieldColumns, formatter.CommandValues)

            builder = New DbQueryBuilderProcedures(server, src, Nothing, Nothing)
        ElseIf objInfo.ObjectType.IsDbCode Then
            ' SQL code files are handled like routines: the operation becomes Insert.
            operation = CsvOperation.Insert
            Dim src = New DbQueryBuilderTableSqlCode(server, objInfo.ObjectCode, csv.FieldColumns,
            formatter.CommandValues)

            builder = New DbQueryBuilderProcedures(server, src, Nothing, Nothing)
        Else
            ' Any other object type returns without writing an output file.
            Return
        End If

        builder.InverseArray = True
        ' Zero or a negative group size leaves the builder's own GroupSize untouched.
        If groupSize > 0 Then
            builder.GroupSize = groupSize
        End If

        ' Each loop starts at row 1 to skip the header row, and the text is taken once from
        ' Query() after all rows are passed.
        Select Case operation
            Case CsvOperation.Update
                For row = 1 To csv.Data.GetLength(1) - 1
                    builder.UpdateQuery(csv.Data, row)
                Next
            Case CsvOperation.Delete
                For row = 1 To csv.Data.GetLength(1) - 1
                    builder.DeleteQuery(csv.Data, row)
                Next
            Case Else
                For row = 1 To csv.Data.GetLength(1) - 1
                    builder.InsertQuery(csv.Data, row)
                Next
        End Select

        CommandLine.WriteAllText(outFileName, builder.Query(), outputEncoding)
    End Sub
End Class

''' <summary>Basic create table field information.</summary>
Public Class DbCreateTableFieldInfo
    Implements IDbCreateTableFieldInfo

    Public Property DataType As String Implements IDbCreateTableFieldInfo.DataType
    Public Property FieldName As String Implements IDbCreateTableFieldInfo.FieldName
    ''' <summary>
    ''' GetFields leaves IsIdentity set only on a field that is also IsPrimaryKey.
    ''' </summary>
    Public Property IsIdentity As Boolean Implements IDbCreateTableFieldInfo.IsIdentity
    Public Property IsPrimaryKey As Boolean Implements IDbCreateTableFieldInfo.IsPrimaryKey
    ''' <summary>
    ''' Nothing in CsvToInsert sets this, so it stays False for inferred fields.
    ''' </summary>
    Public Property IsRowGuidCol As Boolean Implements IDbCreateTableFieldInfo.IsRowGuidCol
    ''' <summary>
    ''' Not part of IDbCreateTableFieldInfo; GetField and GetFields use it to choose DataType
    ''' through GetDbType.
    ''' </summary>
    Public Property SystemType As Type
End Class
