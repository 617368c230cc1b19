' Describes the NuoDB dialect to the shared DbServer base: the constructor fills inherited
' capability flags, SQL text templates and the parameter-matching regex, then registers the type
' table. GenerateCreateTableSql uses the same conventions to build a script. Names are wrapped in
' double quotes, statements end with ";", and progress lines are SQL comments starting "-- print".
' RegisterDataTypes sets ColumnNameFormat before its AddDataType calls read it, so it must run
' before anything that uses that format.
Imports System.Text

Public Class DbServerNuoDB
    Inherits DbServer

    Friend Sub New()
        MyBase.New(DbServerType.NuoDB)

        Name = "NuoDB"

        _Queries = New DbServerQueriesNuoDB()
        DefaultProvider = Nothing

        ' A server value and its port are split on a colon, as in host:port.
        PortDelimiter = ":"

        IsServerSupported = True
        IsServerEmptySupported = True
        IsDatabaseSupported = True
        IsDatabaseDiscoverable = False
        IsFileNameSupported = False

        IsIntegratedSecuritySupported = False
        IsIntegratedSecurityByDefault = False
        IsUserNameSupported = True
        IsPasswordSupported = True
        IsPasswordRequired = True

        IsServerNameCaseSensitive = False
        IsSqlDB = True
        IsStoredProcedureSupported = True

        IsSchemaRequired = False
        IsSchemaSupported = True
        IsDatabaseObjectInUppercase = False
        IsDatabaseObjectInLowercase = False
        IsColumnNameInUppercase = False
        IsColumnNameInLowercase = False

        IsHandlers2Supported = False

        ' This is the system table read for procedure parameters, since database discovery is
        ' turned off above.
        InformationSchemaObjectParameters = "SYSTEM.PROCEDURECOLUMNS"

        FileNameFilter = "All files (*.*)|*.*"
        ' Object names go inside double quotes, so mixed-case names keep their case when quoted.
        ObjectNameFormat = """{0}"""
        ParameterNameFormat = ""
        ' Parameters written into generated code look like :name, which is the form the next
        ' pattern searches for.
        CodeParameterFormat = ":{0}"
        ' Capture group 1 is the colon and the word after it. It must sit between one of the
        ' listed delimiter characters and one of the closing ones. For example, in "WHERE id =
        ' :id;" the text " :id;" matches and ":id" is captured. Inside the first class, "+-/" is a
        ' character range, so ",", "-", "." and "/" are also accepted before the colon.
        SqlParameterPattern = "[ (,>+-/*<=](:\w+)[ ),+-/*;\r\n]"
        ' Fills to, for example, CALL "s"."p" (:a, :b); followed by a line break.
        ExecuteProcedureFormat = "CALL {0} ({1});" & vbCrLf

        ScriptBatchTerminator = ";"
        ScriptPrintCommand = "-- print"

        InsertRowFormat = "INSERT INTO {0} ({1}) VALUES ({2});" & vbCrLf
        UpdateRowFormat = "UPDATE {0} SET {1} WHERE {2};" & vbCrLf
        DeleteRowFormat = "DELETE FROM {0} WHERE {1};" & vbCrLf
        ' The total line is a "-- print" comment like the others, so it runs as a no-op in the
        ' script.
        PrintTotalFormat = "-- print Processed {0} total records;" & vbCrLf

        ' Placeholders 0 to 4 are schema, procedure name, ordinal, parameter name and type name.
        ' Every row is reported as an IN parameter. 0 + NULL yields a NULL that still has a
        ' numeric type, which keeps the LENGTH, PRECISION and SCALE columns numeric.
        InformationSchemaObjectParameterFormatString = " '{0}' AS SCHEMA, '{1}' AS PROCEDURENAME, {2} AS ORDINAL, 'IN' AS PARAMETER_MODE, '{3}' AS NAME, '{4}' AS DATATYPENAME, 0 + NULL AS LENGTH, 0 + NULL AS PRECISION, 0 + NULL AS SCALE"

        RegisterDataTypes()
        RegisterVariantDataType()
    End Sub

    ''' <summary>
    ''' Builds the script top to bottom. It starts with an optional CREATE SCHEMA, then an optional
    ''' DROP TABLE, then one CREATE TABLE with a column line per named field and a trailing PRIMARY
    ''' KEY clause. Each step is followed by a "-- print" progress comment.
    ''' </summary>
    Public Overrides Function GenerateCreateTableSql(schema As String, name As String, isNewSchema As Boolean, isNewTable As Boolean, fields As IEnumerable(Of IDbCreateTableFieldInfo), seed As Integer) As String

        ' A missing field list is rejected up front.
        If fields Is Nothing Then
            Throw New ArgumentNullException("fields")
        End If

        Dim identityFieldDefinition As String = Nothing

        Dim b As New StringBuilder()
        Dim pk As New StringBuilder()

        ' The schema name is quoted in the statement but unquoted in the print comment.
        If isNewSchema Then
            b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "CREATE SCHEMA ""{0}"";", schema))
            b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "-- print Schema {0} has been created;", schema))
            b.AppendLine()
        End If

        ' When the table already exists it is dropped first, so the CREATE below always builds it
        ' fresh.
        If Not isNewTable Then
            b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "DROP TABLE ""{0}"".""{1}"";", schema, name))
            b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been dropped;", schema, name))
            b.AppendLine()
        End If

        b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "CREATE TABLE ""{0}"".""{1}"" (", schema, name))

        For Each field As IDbCreateTableFieldInfo In fields
            With field
                ' Fields with no name are skipped entirely, including from the key list.
                If Not String.IsNullOrEmpty(.FieldName) Then

                    ' Identity comes first among these cases. A field that is both identity and
                    ' key still reaches the key list below, because that check is a separate If.
                    ' For example, id integer (identity, key) and name varchar(50) give "id"
                    ' integer NOT NULL GENERATED ALWAYS AS IDENTITY, then "name" varchar(50), then
                    ' PRIMARY KEY ("id").
                    If .IsIdentity Then
                        b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL GENERATED ALWAYS AS IDENTITY,", .FieldName, .DataType))
                    ElseIf .IsRowGuidCol Then
                        b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))
                    ElseIf .IsPrimaryKey Then
                        b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))
                    Else
                        b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1},", .FieldName, .DataType))
                    End If

                    ' Key columns are joined in field order. Keys a and b give "a", "b".
                    If .IsPrimaryKey Then
                        If pk.Length > 0 Then
                            pk.Append(", ")
                        End If
                        pk.Append(String.Format(Globalization.CultureInfo.InvariantCulture, """{0}""", .FieldName))
                    End If
                End If
            End With
        Next

        ' Every column line ends with a comma, so this clause must stay last in the list. With
        ' no key column, the last comma is taken off instead.
        If pk.Length > 0 Then
            b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "  PRIMARY KEY ({0})", pk.ToString()))
        Else
            RemoveLastComma(b)
        End If

        ' This closes the column list opened by the CREATE TABLE line.
        b.AppendLine(");")
        b.AppendLine()

        b.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been created;", schema, name))
        If identityFieldDefinition IsNot Nothing Then
            b.AppendLine(identityFieldDefinition)
        End If

        b.AppendLine()

        Return b.ToString()

    End Function

    Protected Sub RegisterDataTypes()

        ' ColumnNameFormat is set at this point because the plain types below pass it as their
        ' select expression.
        DataTypes.IsDataTypeInLowercase = True

        ColumnNameFormat = """{0}"""

        DataTypes.AddDataType("integer", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("smallint", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("bigint", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, "{0}", "G")

        DataTypes.AddDataType("boolean", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, "{0}", Nothing)

        DataTypes.AddDataType("float", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("double", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, "{0}", "G")
        ' The numeric types use a definition format with two extra placeholders, 2 and 3, where
        ' integer and float use "{0}" alone.
        DataTypes.AddDataType("number", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("numeric", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("decimal", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")

        ' Plain time uses its own definition format and casts to TIMESTAMP when selected. time(1)
        ' to time(9) instead cast to VARCHAR(255) and format values with seven fractional digits.
        DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time, "{0}({3})", "CAST(""{0}"" AS TIMESTAMP) AS ""{0}""", True, "'{0}'", "HH:mm:ss")
        DataTypes.AddDataType("time(1)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fffffff")
        DataTypes.AddDataType("time(2)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fffffff")
        DataTypes.AddDataType("time(3)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fffffff")
        DataTypes.AddDataType("time(4)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fffffff")
        DataTypes.AddDataType("time(5)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fffffff")
        DataTypes.AddDataType("time(6)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fffffff")
        DataTypes.AddDataType("time(7)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fffffff")
        DataTypes.AddDataType("time(8)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fffffff")
        DataTypes.AddDataType("time(9)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "HH:mm:ss.fffffff")

        DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd")
        ' timestamp and timestamp(6) are selected as they are and formatted to whole seconds. The
        ' other precisions are cast to text and use seven fractional digits.
        DataTypes.AddDataType("timestamp", DbExcelType.DateTimeType, DbType.DateTime, "{0}({3})", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
        DataTypes.AddDataType("timestamp(6)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
        DataTypes.AddDataType("timestamp(1)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("timestamp(2)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("timestamp(3)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("timestamp(4)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("timestamp(5)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("timestamp(7)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("timestamp(8)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("timestamp(9)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "CAST(""{0}"" AS VARCHAR(255)) AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")

        ' The length-bearing string types fill placeholder 1 in their definition, for example
        ' varchar(50).
        DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        DataTypes.AddDataType("nvarchar", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        DataTypes.AddDataType("char", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        DataTypes.AddDataType("nchar", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        ' When a value is longer than 32767 characters, the select expression returns the literal
        ' '<...>' in its place. The column keeps its own name through the alias.
        DataTypes.AddDataType("string", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""", True, "'{0}'", Nothing)
        ' text and clob pass False as the sixth argument, where string passes True.
        DataTypes.AddDataType("text", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("clob", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("enum", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, "'{0}'", Nothing)

        ' The binary family has no select expression and no value format, so both are Nothing.
        DataTypes.AddDataType("blob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)

        ' Plain binary is marked NotSupported, while binary varying and varbinary map to
        ' ImageType.
        DataTypes.AddDataType("binary", DbExcelType.NotSupported, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
        DataTypes.AddDataType("binary varying", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
        DataTypes.AddDataType("varbinary", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)

    End Sub

End Class
