''' <summary>
''' PostgreSQL Database Server class.
''' </summary>
Public Class DbServerPostgreSQL : Inherits DbServer
    ''' <summary>
    ''' Initializes a new instance of the <see cref="DbServerPostgreSQL"/> class.
    ''' </summary>
    Friend Sub New()
        ' The base constructor runs before every assignment below, so each value set here is the
        ' final setting for this server type. ColumnNameFormat is the exception: RegisterDataTypes
        ' sets it to the quoted form.
        MyBase.New(DbServerType.PostgreSQL)

        Name = "PostgreSQL"

        _Queries = New DbServerQueriesPostgreSql()

        DefaultProvider = Nothing

        ' The delimiter carries its own connection-string keyword, so a port is written as a
        ' separate Port entry rather than appended to the host name.
        PortDelimiter = ";Port="
        IsServerSupported = True
        IsServerEmptySupported = True
        IsDatabaseSupported = True
        IsDatabaseDiscoverable = True
        IsFileNameSupported = False
        IsIntegratedSecuritySupported = True
        ' Integrated security is available but off by default, which is why user name and password
        ' are both supported and the password is marked required.
        IsIntegratedSecurityByDefault = False
        IsUserNameSupported = True
        IsPasswordSupported = True
        IsPasswordRequired = True
        IsServerNameCaseSensitive = False
        IsSqlDB = True
        IsStoredProcedureSupported = True
        ' Schema-qualified names are accepted but not demanded, unlike the OData server, which
        ' requires a schema.
        IsSchemaRequired = False
        IsSchemaSupported = True

        IsDatabaseObjectInUppercase = False
        IsDatabaseObjectInLowercase = False
        IsColumnNameInUppercase = False
        IsColumnNameInLowercase = False

        ' New features
        IsHandlers2Supported = False
        ' information_schema.parameters only carries specific_name, which in PostgreSQL is the
        ' routine name with a numeric suffix. Joining routines on schema and specific_name lets
        ' the plain routine_name be returned under the specific_name alias, so callers match
        ' parameters by the name they see. The parentheses let the text stand where a table name
        ' is expected.
        InformationSchemaObjectParameters =
                "(SELECT p.specific_schema, r.routine_name AS specific_name, p.ordinal_position, p.parameter_mode, " &
                "p.parameter_name, p.data_type, p.character_maximum_length, p.numeric_precision, p.numeric_scale " &
                "FROM information_schema.parameters p " &
                "INNER JOIN information_schema.routines r ON r.specific_schema = p.specific_schema AND " &
                "r.specific_name = p.specific_name)"

        FileNameFilter = "All files (*.*)|*.*"
        ' Identifiers are always double-quoted because PostgreSQL folds unquoted names to
        ' lowercase. Quoting MyTable as "MyTable" keeps its case, which matches the four
        ' upper/lowercase flags all being False.
        ObjectNameFormat = """{0}"""
        ParameterNameFormat = ""
        ' A parameter named id is written into generated SQL as :id, the form that
        ' SqlParameterPattern later recognises.
        CodeParameterFormat = ":{0}"
        ' Group 1 captures a :name only when a space, bracket, comma or operator character sits
        ' before it and a delimiter sits after it. In "WHERE id = :id;" it captures :id. In a cast
        ' such as x::int, each colon is preceded by x or by another colon, so nothing is captured.
        ' A parameter at the very end of the text, with nothing after it, is not matched.
        SqlParameterPattern = "[ (,>+-/*<=](:\w+)[ ),+-/*;\r\n]"

        ' Functions are called as set-returning functions, for example SELECT * FROM "s"."f" (1,
        ' 'a'); procedures with CALL, through .NET and ODBC providers alike.
        ExecuteProcedureFormat = "SELECT * FROM {0} ({1});" & vbCrLf
        ' {0} receives the formatted procedure name and {1} the argument list, giving for example
        ' CALL "s"."p" (1, 'a');.
        ExecuteFormats.Item("PROCEDURE") = "CALL {0} ({1});" & vbCrLf
        ExecuteFormats.Item("PROCEDURE_NET") = ExecuteFormats("PROCEDURE")
        ' Every statement format in this class ends with this semicolon followed by a line break,
        ' so generated statements can be concatenated into one script.
        ScriptBatchTerminator = ";"
        ' Print lines start with the SQL comment marker, so the server ignores them.
        ' GenerateCreateTableSql and PrintTotalFormat write their status lines in this same form.
        ScriptPrintCommand = "-- print"

        ' {0} is the table, {1} the column list and {2} the matching value list. The trailing line
        ' break keeps one row per line when many inserts are appended.
        InsertRowFormat = "INSERT INTO {0} ({1}) VALUES ({2});" & vbCrLf
        UpdateRowFormat = "UPDATE {0} SET {1} WHERE {2};" & vbCrLf
        DeleteRowFormat = "DELETE FROM {0} WHERE {1};" & vbCrLf

        ' With 120 records this produces "-- print Processed 120 total records;", which the server
        ' treats as a comment.
        PrintTotalFormat = "-- print Processed {0} total records;" & vbCrLf

        ' Builds one literal row whose column names match the InformationSchemaObjectParameters
        ' subquery, with parameter_mode fixed to 'in'. "0 + NULL" yields a NULL of integer type
        ' rather than an untyped NULL, so these columns stay numeric. Example arguments public, f,
        ' 1, a, integer give 'public' as specific_schema, 'f' as specific_name, 1 as
        ' ordinal_position and so on.
        InformationSchemaObjectParameterFormatString =
            " '{0}' as specific_schema, '{1}' as specific_name, {2} as ordinal_position, " &
            "'in' as parameter_mode, '{3}' as parameter_name, '{4}' as data_type, " &
            "0 + NULL AS character_maximum_length, 0 + NULL AS numeric_precision, 0 + NULL AS numeric_scale, " &
            "0 + NULL AS datetime_precision"

        ' Register supported data types.
        RegisterDataTypes()

        ' Register Variant data type.
        RegisterVariantDataType()
    End Sub

    ''' <summary>
    ''' Returns script text only and executes nothing. The script has an optional CREATE SCHEMA, an
    ''' optional DROP TABLE, a CREATE TABLE with one line per named field, and a PRIMARY KEY clause
    ''' when any field is flagged as a key. Each step is followed by a print line.
    ''' </summary>
    Public Overrides Function GenerateCreateTableSql(schema As String, name As String,
                                                     isNewSchema As Boolean, isNewTable As Boolean, fields As IEnumerable(Of IDbCreateTableFieldInfo),
                                                     seed As Integer) As String
        ' A null field list is rejected before any text is built.
        If (fields Is Nothing) Then Throw New ArgumentNullException("fields")

        ' Create Table command
        Dim sql As String = Nothing
        ' Primary key columns
        Dim primaryKeyColumns As New Text.StringBuilder()

        ' Collects every statement and print line in order. Blank lines separate the steps.
        Dim script As New Text.StringBuilder()

        ' Schema
        If (isNewSchema) Then
            ' IF NOT EXISTS lets the script rerun without failing when the schema already exists.
            ' Quoting keeps the schema name's case.
            script.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "CREATE SCHEMA IF NOT EXISTS ""{0}"";", schema))
            ' Uses the ScriptPrintCommand prefix, so this status line is an SQL comment to the
            ' server.
            script.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "-- print Schema {0} has been created;", schema))
            script.AppendLine()
        End If

        ' Drop table
        If (Not isNewTable) Then
            ' When the table is not new, it is dropped first, so the following CREATE always
            ' builds it afresh and its rows are lost. When isNewTable is True, no drop happens,
            ' and CREATE TABLE IF NOT EXISTS leaves any existing table of that name unchanged.
            script.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "DROP TABLE IF EXISTS ""{0}"".""{1}"";", schema, name))
            script.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been dropped;", schema, name))
            script.AppendLine()
        End If

        ' Create table
        script.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "CREATE TABLE IF NOT EXISTS ""{0}"".""{1}"" (", schema, name))

        ' Fields keep their given order. A field with a null or empty FieldName produces no column
        ' and is not added to the key.
        For Each field As IDbCreateTableFieldInfo In fields
            With field
                If (Not String.IsNullOrEmpty(.FieldName)) Then
                    ' Identity, row-guid and primary-key fields all produce the same text: the
                    ' quoted name, the DataType inserted verbatim and NOT NULL. For example, Id
                    ' with integer gives "Id" integer NOT NULL followed by a comma.
                    If (.IsIdentity) Then
                        script.AppendLine(String.Format(
                            Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))
                    ElseIf (.IsRowGuidCol) Then
                        script.AppendLine(String.Format(
                            Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))
                    ElseIf (.IsPrimaryKey) Then
                        script.AppendLine(String.Format(
                            Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))
                    Else
                        ' Other columns get no nullability clause, so they are nullable. Every
                        ' column line ends with a comma; the key clause or RemoveLastComma deals
                        ' with it afterwards.
                        script.AppendLine(String.Format(
                            Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1},", .FieldName, .DataType))
                    End If
                    ' Checked separately from the branch above, so a field that is both identity
                    ' and primary key still joins the key list.
                    If (.IsPrimaryKey) Then
                        ' The separator is added only before the second and later names, so keys
                        ' Id and Code give "Id", "Code".
                        If (primaryKeyColumns.Length > 0) Then primaryKeyColumns.Append(", ")
                        primaryKeyColumns.Append(String.Format(Globalization.CultureInfo.InvariantCulture, """{0}""", .FieldName))
                    End If
                End If
            End With
        Next

        ' Primary keys
        If (primaryKeyColumns.Length > 0) Then
            ' As the last item in the column list, this clause makes the comma after the final
            ' column line valid, for example PRIMARY KEY ("Id", "Code").
            script.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "  PRIMARY KEY ({0})", primaryKeyColumns.ToString()))
        Else
            ' With no key clause the final column line still ends in a comma. It has to be removed
            ' or the closing bracket would follow a comma and the statement would fail.
            RemoveLastComma(script)
        End If

        script.AppendLine(");")
        script.AppendLine()
        script.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been created;", schema, name))
        If (sql IsNot Nothing) Then script.AppendLine(sql)
        script.AppendLine()

        ' The caller gets the whole script as one string, with every statement already ending in a
        ' semicolon.
        Return script.ToString()
    End Function

    ''' <summary>
    ''' Registers the native type names this server reports. In the type formats, varchar and char
    ''' use {1}, numeric uses {2},{3}, and time and timestamp use {3}. The select format sets how a
    ''' column is read, and the quoted {0} formats sets how a value is written as a literal. Called
    ''' by the constructor before RegisterVariantDataType.
    ''' </summary>
    Protected Sub RegisterDataTypes()
        ' Set before any type is added, ahead of the registrations that depend on it.
        DataTypes.IsDataTypeInLowercase = True
        ColumnNameFormat = """{0}"""

        ' Numeric types
        DataTypes.AddDataType("integer", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, "{0}", "G")
        ' smallint and bigint map to Int16 and Int64.
        DataTypes.AddDataType("smallint", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("bigint", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, "{0}", "G")
        ' The serial types map to the same DbType as their integer counterparts, so they are read
        ' and written exactly like integer, smallint and bigint.
        DataTypes.AddDataType("serial", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("smallserial", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("bigserial", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, "{0}", "G")

        ' Boolean
        DataTypes.AddDataType("boolean", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, "'{0}'", Nothing)

        ' Floating point numbers
        DataTypes.AddDataType("double precision", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, "{0}", "G")
        ' real is read through DbType.Double, like double precision.
        DataTypes.AddDataType("real", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, "{0}", "G")
        ' numeric(18,4) is produced from the {2} and {3} placeholders and read as Decimal.
        DataTypes.AddDataType("numeric", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("decimal", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")
        ' money is handled as a Double rather than a Decimal.
        DataTypes.AddDataType("money", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, "{0}", "G")

        ' Date and time types
        DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time, "{0}({3})", ColumnNameFormat, True, "'{0}'", "HH:mm:ss")
        ' Precisions 1 to 3 are read natively and written with millisecond fractions (.fff).
        DataTypes.AddDataType("time(1)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, "'{0}'", "HH:mm:ss.fff")
        DataTypes.AddDataType("time(2)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, "'{0}'", "HH:mm:ss.fff")
        DataTypes.AddDataType("time(3)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, "'{0}'", "HH:mm:ss.fff")
        ' From precision 4 upward the column is selected as text through CAST to VARCHAR, and
        ' values are written with six fractional digits.
        DataTypes.AddDataType("time(4)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.ffffff")
        DataTypes.AddDataType("time(5)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.ffffff")
        DataTypes.AddDataType("time(6)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.ffffff")
        ' The long catalog spelling is registered as well, with the same settings as time and its
        ' precision variants.
        DataTypes.AddDataType("time without time zone", DbExcelType.TimeType, DbType.Time, "{0}({3})", ColumnNameFormat, True, "'{0}'", "HH:mm:ss")
        DataTypes.AddDataType("time without time zone(1)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, "'{0}'", "HH:mm:ss.fff")
        DataTypes.AddDataType("time without time zone(2)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, "'{0}'", "HH:mm:ss.fff")
        DataTypes.AddDataType("time without time zone(3)", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, "'{0}'", "HH:mm:ss.fff")
        DataTypes.AddDataType("time without time zone(4)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.ffffff")
        DataTypes.AddDataType("time without time zone(5)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.ffffff")
        DataTypes.AddDataType("time without time zone(6)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.ffffff")
        ' Time with a time zone is always selected as text, even at base precision. Its literal
        ' format adds the zzz offset while the DbType stays Time.
        DataTypes.AddDataType("time with time zone", DbExcelType.TimeType, DbType.Time, "{0}({3})", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss zzz")
        DataTypes.AddDataType("time with time zone(1)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fff zzz")
        DataTypes.AddDataType("time with time zone(2)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fff zzz")
        DataTypes.AddDataType("time with time zone(3)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fff zzz")
        DataTypes.AddDataType("time with time zone(4)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.ffffff zzz")
        DataTypes.AddDataType("time with time zone(5)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.ffffff zzz")
        DataTypes.AddDataType("time with time zone(6)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "HH:mm:ss.ffffff zzz")
        ' Dates are written as quoted yyyy-MM-dd literals.
        DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd")
        ' timestamp follows the same precision split as time: native reading up to 3, text from 4.
        DataTypes.AddDataType("timestamp", DbExcelType.DateTimeType, DbType.DateTime, "{0}({3})", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
        DataTypes.AddDataType("timestamp(1)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("timestamp(2)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("timestamp(3)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("timestamp(4)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.ffffff")
        DataTypes.AddDataType("timestamp(5)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.ffffff")
        DataTypes.AddDataType("timestamp(6)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.ffffff")
        ' The long catalog name mirrors timestamp and its precision variants.
        DataTypes.AddDataType("timestamp without time zone", DbExcelType.DateTimeType, DbType.DateTime, "{0}({3})", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
        DataTypes.AddDataType("timestamp without time zone(1)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("timestamp without time zone(2)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("timestamp without time zone(3)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("timestamp without time zone(4)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.ffffff")
        DataTypes.AddDataType("timestamp without time zone(5)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.ffffff")
        DataTypes.AddDataType("timestamp without time zone(6)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.ffffff")
        ' Timestamps with a time zone map to DateTimeOffset, are always selected as text, and
        ' carry the zzz offset in literals.
        DataTypes.AddDataType("timestamp with time zone", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}({3})", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss zzz")
        DataTypes.AddDataType("timestamp with time zone(1)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff zzz")
        DataTypes.AddDataType("timestamp with time zone(2)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff zzz")
        DataTypes.AddDataType("timestamp with time zone(3)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff zzz")
        DataTypes.AddDataType("timestamp with time zone(4)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.ffffff zzz")
        DataTypes.AddDataType("timestamp with time zone(5)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.ffffff zzz")
        DataTypes.AddDataType("timestamp with time zone(6)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.ffffff zzz")

        ' String types
        DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        ' The catalog's long spelling of varchar, with the same length format.
        DataTypes.AddDataType("character varying", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        ' Fixed-length strings map to StringFixedLength, for both char and character.
        DataTypes.AddDataType("char", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        DataTypes.AddDataType("character", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        ' A value longer than 32767 characters is returned as the literal '<...>'. A
        ' 40000-character value reads as '<...>', and a 100-character value is returned unchanged.
        DataTypes.AddDataType("text", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""", False, "'{0}'", Nothing)
        ' Columns of unresolved type map to the Variant type and DbType.Object.
        DataTypes.AddDataType("unknown", DbExcelType.VariantType, DbType.Object, "{0}", ColumnNameFormat, True, "{0}", Nothing)
        ' refcursor has no select or literal format, so it is neither read as a column nor written
        ' as a value.
        DataTypes.AddDataType("refcursor", DbExcelType.StringType, DbType.String, "{0}", Nothing, False, Nothing, Nothing)

        ' Enums
        DataTypes.AddDataType("enum", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, "'{0}'", Nothing)

        ' UUID
        DataTypes.AddDataType("UUID", DbExcelType.GuidType, DbType.Guid, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", False, "'{0}'", Nothing)

        ' Interval
        DataTypes.AddDataType("interval", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, "'{0}'", Nothing)

        ' Network
        DataTypes.AddDataType("cidr", DbExcelType.StringType, DbType.String, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", False, "'{0}'", Nothing)
        ' Network address types are selected as text and handled as strings.
        DataTypes.AddDataType("inet", DbExcelType.StringType, DbType.String, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("macaddr", DbExcelType.StringType, DbType.String, "{0}", "CAST(""{0}"" AS VARCHAR) AS ""{0}""", False, "'{0}'", Nothing)

        ' binary data types
        DataTypes.AddDataType("blob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
        ' bytea has no spreadsheet mapping, and like the other binary types it has no select or
        ' literal format.
        DataTypes.AddDataType("bytea", DbExcelType.NotSupported, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
        ' binary varying and varbinary map to the image type but, like bytea, have no select or
        ' literal format.
        DataTypes.AddDataType("binary varying", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
        DataTypes.AddDataType("varbinary", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)

    End Sub
End Class
