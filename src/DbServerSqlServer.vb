' Describes Microsoft SQL Server to the shared DbServer model. The constructor sets capability
' flags, bracket quoting, parameter and script templates, and then registers the SQL Server data
' types, each with its read expression and literal format. GenerateCreateTableSql assembles a
' T-SQL script that can optionally create the schema and drop the old table. It then creates the
' table with its clustered primary key and an optional newid() default. The batches in that script
' are separated by GO lines, and each batch is followed by a print message.
Imports System.Globalization
Imports System.Text

Public Class DbServerSqlServer
  Inherits DbServer

#Region " Constructors "

  ''' <summary>
  ''' Friend, so only code in this assembly can create the instance. The flags and formats are
  ''' assigned before RegisterDataTypes runs, and that method also sets ColumnNameFormat before its
  ''' first AddDataType call.
  ''' </summary>
  Friend Sub New()
    MyBase.New(DbServerType.SqlServer)

    Name = "Microsoft SQL Server"
    _Queries = New DbServerQueriesSqlServer

    DefaultProvider = "Provider=SQLOLEDB"
    ' SQL Server connection strings write a port after the host with a comma, for example
    ' "host,1433", not with a colon.
    PortDelimiter = ","
    IsServerSupported = True
    IsServerEmptySupported = True
    IsDatabaseSupported = True
    IsDatabaseDiscoverable = True
    IsFileNameSupported = True
    IsIntegratedSecuritySupported = True
    IsIntegratedSecurityByDefault = True
    IsUserNameSupported = True
    IsPasswordSupported = True
    IsPasswordRequired = True
    IsServerNameCaseSensitive = False
    IsSqlDB = True
    IsStoredProcedureSupported = False
    IsSchemaRequired = True
    IsSchemaSupported = True
    IsDatabaseObjectInUppercase = False
    IsDatabaseObjectInLowercase = False
    IsColumnNameInUppercase = False
    IsColumnNameInLowercase = False

    IsHandlers2Supported = True

    InformationSchemaObjectParameters = "INFORMATION_SCHEMA.PARAMETERS"
    FileNameFilter = "Microsoft SQL Server Databases (*.mdf)|*.mdf|All files (*.*)|*.*"

    ' Names are wrapped in square brackets; formatting "Order Details" gives "[Order Details]".
    ObjectNameFormat = "[{0}]"
    ' Formatting "id" gives "@id = ", the named-argument prefix; CodeParameterFormat below gives
    ' the bare "@id".
    ParameterNameFormat = "@{0} = "
    CodeParameterFormat = "@{0}"
    ' Group 1 captures an @name only when a delimiter precedes and follows it. For "WHERE a=@id;"
    ' it captures "@id". A name at the very start or end of the text, with no character around it,
    ' is not matched. Inside the first class, "+-/" is a character range.
    SqlParameterPattern = "[ (,>+-/*<=](@\w+)[ ),+-/*;\r\n]"

    ' {0} receives the object name and {1} the argument list; for example "EXEC [dbo].[p] @id =
    ' 5;".
    ExecuteProcedureFormat = "EXEC {0} {1};" & vbCrLf
    ' Table-valued functions are executed by selecting from them with the arguments in
    ' parentheses, not with EXEC.
    ExecuteFormats.Item("FUNCTION") = "SELECT * FROM {0} ({1});" & vbCrLf

    MergeBySelect = True
    ' GO is a client batch separator, not a T-SQL statement, so the scripts place it on a line by
    ' itself.
    ScriptGroupTerminator = "GO" & vbCrLf
    ScriptBatchTerminator = "GO"
    ScriptPrintCommand = "-- print"

    InsertRowFormat = "INSERT INTO {0} ({1}) VALUES ({2});" & vbCrLf
    ' TOP(1) limits each generated UPDATE or DELETE to a single row, even when the WHERE clause
    ' matches duplicates.
    UpdateRowFormat = "UPDATE TOP(1) {0} SET {1} WHERE {2};" & vbCrLf
    DeleteRowFormat = "DELETE TOP(1) FROM {0} WHERE {1};" & vbCrLf

    ' Explicit values can be inserted into an identity column only between these ON and OFF
    ' statements for the same table.
    InsertIdentityOnFormat = "SET IDENTITY_INSERT {0} ON;" & vbCrLf
    InsertIdentityOffFormat = "SET IDENTITY_INSERT {0} OFF;" & vbCrLf

    PrintTotalFormat = "GO" & vbCrLf & "print 'Processed {0} total records';" & vbCrLf

    ' Builds one row shaped like INFORMATION_SCHEMA.PARAMETERS from literal values. "0 + NULL"
    ' gives a NULL typed as int instead of an untyped NULL, so the length and precision columns
    ' keep a numeric type.
    InformationSchemaObjectParameterFormatString =
      " '{0}' AS SPECIFIC_SCHEMA, '{1}' AS SPECIFIC_NAME, {2} AS ORDINAL_POSITION, " +
      "'IN' AS PARAMETER_MODE, '{3}' AS PARAMETER_NAME, '{4}' AS DATA_TYPE, " +
      "0 + NULL AS CHARACTER_MAXIMUM_LENGTH, " +
      "0 + NULL AS NUMERIC_PRECISION, 0 + NULL AS NUMERIC_SCALE, 0 + NULL AS DATETIME_PRECISION"

    RegisterDataTypes()
    RegisterVariantDataType()
  End Sub

#End Region

#Region " Create/Drop Table "

  ''' <summary>
  ''' Column lines are emitted in input order. Identity wins over ROWGUIDCOL. Key columns are NOT
  ''' NULL and all other columns are NULL, and every key column also goes into one clustered key.
  ''' </summary>
  Public Overrides Function GenerateCreateTableSql(ByVal schema As String, ByVal name As String, ByVal isNewSchema As Boolean, ByVal isNewTable As Boolean, ByVal fields As System.Collections.Generic.IEnumerable(Of IDbCreateTableFieldInfo), ByVal seed As Integer) As String
    If fields Is Nothing Then Throw New ArgumentNullException("fields")

    Dim constraintSql As String
    Dim sb As StringBuilder
    Dim sbPrimaryKeys As StringBuilder
    sb = New StringBuilder

    sbPrimaryKeys = New StringBuilder

    ' CREATE SCHEMA must be alone in its batch, so it is closed with GO before anything else.
    If isNewSchema Then
      sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE SCHEMA [{0}]", schema))
      sb.AppendLine("GO")
      sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "print 'Schema [{0}] has been created'", schema))
      sb.AppendLine("GO")
    End If

    ' When the table already exists, it is dropped in its own batch and then re-created below.
    If Not isNewTable Then
      sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "DROP TABLE [{0}].[{1}]", schema, name))
      sb.AppendLine("GO")
      sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "print 'Table [{0}].[{1}] has been dropped'", schema, name))
      sb.AppendLine("GO")
    End If

    sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE TABLE [{0}].[{1}] (", schema, name))

    ' Holds at most one ALTER TABLE statement. Each ROWGUIDCOL column overwrites the value, so the
    ' last such column in the input is the one emitted.
    constraintSql = Nothing

    For Each fieldInfo As IDbCreateTableFieldInfo In fields
      With fieldInfo
        ' Entries with an empty or null field name produce neither a column nor a key entry.
        If Not String.IsNullOrEmpty(.FieldName) Then
          If .IsIdentity Then
            ' Doubling "]" keeps a bracketed name intact; for example a]b becomes [a]]b]. The
            ' identity seed and increment are always 1.
            sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "    [{0}] {1} IDENTITY(1,1) NOT NULL,", .FieldName.Replace("]", "]]"), .DataType))
          Else
            If .IsRowGuidCol Then
              sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "    [{0}] {1} ROWGUIDCOL NOT NULL,", .FieldName.Replace("]", "]]"), .DataType))
              ' The default is built here and emitted after the table exists. Brackets are
              ' stripped from the field name only for the constraint's name. For schema dbo, table
              ' Orders and field Id this gives [DF_Orders_dbo_Id].
              constraintSql = String.Format(CultureInfo.InvariantCulture, "ALTER TABLE [{0}].[{1}] ADD CONSTRAINT [DF_{1}_{0}_{2}] DEFAULT (newid()) FOR [{2}]", schema, name, .FieldName.Replace("[", "").Replace("]", ""))
            ElseIf .IsPrimaryKey Then
              sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "    [{0}] {1} NOT NULL,", .FieldName.Replace("]", "]]"), .DataType))
            Else
              sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "    [{0}] {1} NULL,", .FieldName.Replace("]", "]]"), .DataType))
            End If
          End If

          ' This check is separate from the branch above, so an identity or ROWGUIDCOL column can
          ' still be part of the key.
          If .IsPrimaryKey Then
            ' Key columns are joined with a comma and newline, so there is no trailing comma after
            ' the last one.
            If sbPrimaryKeys.Length > 0 Then
              sbPrimaryKeys.AppendLine(",")
            End If
            sbPrimaryKeys.Append(String.Format(CultureInfo.InvariantCulture, "    [{0}] ASC", .FieldName.Replace("]", "]]")))
          End If
        End If
      End With
    Next fieldInfo

    ' Every column line above ends with a comma, which this constraint line completes. The
    ' constraint is named PK_table_schema; for dbo.t that is PK_t_dbo. With no key column, the
    ' comma of the last column line is taken off instead.
    If sbPrimaryKeys.Length > 0 Then
      sb.Append(String.Format(CultureInfo.InvariantCulture, "  CONSTRAINT [PK_{1}_{0}] PRIMARY KEY CLUSTERED", schema, name))
      sb.AppendLine(" (")
      sb.AppendLine(sbPrimaryKeys.ToString)
      sb.AppendLine("  )")
    Else
      RemoveLastComma(sb)
    End If
    sb.AppendLine(")")
    sb.AppendLine("GO")

    ' The newid() default runs in a separate batch after CREATE TABLE's GO, when the column
    ' already exists.
    If constraintSql IsNot Nothing Then
      sb.AppendLine(constraintSql)
      sb.AppendLine("GO")
    End If

    sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "print 'Table [{0}].[{1}] has been created'", schema, name))
    sb.AppendLine("GO")

    Return sb.ToString
  End Function

#End Region

#Region " Data Types "

  ''' <summary>
  ''' Each call registers a type name. The fifth argument is the expression used to read the column,
  ''' or Nothing. The last two arguments are the literal pattern and the .NET format string used to
  ''' write a value, for example "G" for numbers or "yyyyMMdd HH:mm:ss" for dates.
  ''' </summary>
  Protected Sub RegisterDataTypes()

    DataTypes.IsDataTypeInLowercase = True

    ' Set here because the plain types below pass it as their read expression, which selects the
    ' column as-is, such as [Price].
    ColumnNameFormat = "[{0}]"

    DataTypes.AddDataType("int", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, "{0}", "G")
    DataTypes.AddDataType("tinyint", DbExcelType.IntegerType, DbType.Byte, "{0}", ColumnNameFormat, True, "{0}", "G")
    DataTypes.AddDataType("smallint", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, "{0}", "G")
    DataTypes.AddDataType("bigint", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, "{0}", "G")

    DataTypes.AddDataType("bit", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, "{0}", Nothing)

    DataTypes.AddDataType("float", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, "{0}", "G")
    ' numeric and decimal declare two extra size values, written as "{0}({2},{3})", and most other
    ' types use only {0} or {0}({1}).
    DataTypes.AddDataType("numeric", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")
    DataTypes.AddDataType("decimal", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")
    DataTypes.AddDataType("real", DbExcelType.DoubleType, DbType.Single, "{0}", ColumnNameFormat, True, "{0}", "G")

    DataTypes.AddDataType("smallmoney", DbExcelType.DoubleType, DbType.Decimal, "{0}", ColumnNameFormat, True, "{0}", "G")
    DataTypes.AddDataType("money", DbExcelType.DoubleType, DbType.Decimal, "{0}", ColumnNameFormat, True, "{0}", "G")

    ' The date is read back as DATETIME. Dates are written as 'yyyyMMdd', so 5 March 2024 becomes
    ' '20240305', a form SQL Server parses independently of the language setting.
    DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date, "{0}", "CAST([{0}] AS DATETIME) AS [{0}]", True, "'{0}'", "yyyyMMdd")
    DataTypes.AddDataType("smalldatetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyyMMdd HH:mm:ss")
    DataTypes.AddDataType("datetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyyMMdd HH:mm:ss.fff")

    DataTypes.AddDataType("datetime2", DbExcelType.DateTimeType, DbType.DateTime2, "{0}({2})", "CAST([{0}] AS DATETIME) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss")

    ' Variants with 0–3 fractional digits fit DATETIME, which keeps milliseconds, so they are cast
    ' to DATETIME. Variants with 4–7 digits would lose precision that way, so they are read as
    ' VARCHAR and written with seven fractional digits.
    DataTypes.AddDataType("datetime2(0)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "CAST([{0}] AS DATETIME) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss")
    DataTypes.AddDataType("datetime2(1)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "CAST([{0}] AS DATETIME) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fff")
    DataTypes.AddDataType("datetime2(2)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "CAST([{0}] AS DATETIME) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fff")
    DataTypes.AddDataType("datetime2(3)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "CAST([{0}] AS DATETIME) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fff")
    DataTypes.AddDataType("datetime2(4)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fffffff")
    DataTypes.AddDataType("datetime2(5)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fffffff")
    DataTypes.AddDataType("datetime2(6)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fffffff")
    DataTypes.AddDataType("datetime2(7)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fffffff")

    ' The "zzz" offset part writes values such as '20240305 14:30:00 +02:00'.
    DataTypes.AddDataType("datetimeoffset", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}({2})", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss zzz")

    DataTypes.AddDataType("datetimeoffset(0)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss zzz")
    DataTypes.AddDataType("datetimeoffset(1)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fff zzz")
    DataTypes.AddDataType("datetimeoffset(2)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fff zzz")
    DataTypes.AddDataType("datetimeoffset(3)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fff zzz")
    DataTypes.AddDataType("datetimeoffset(4)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fffffff zzz")
    DataTypes.AddDataType("datetimeoffset(5)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fffffff zzz")
    DataTypes.AddDataType("datetimeoffset(6)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fffffff zzz")
    DataTypes.AddDataType("datetimeoffset(7)", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "yyyyMMdd HH:mm:ss.fffffff zzz")

    ' CAST of a time to DATETIME puts it on 1900-01-01, and the DATEADD moves it back to
    ' 1899-12-31 with the same clock time. Times with 4–7 fractional digits are read as text
    ' instead.
    DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time, "{0}({2})", "DATEADD(DAY, -1, CAST([{0}] AS DATETIME)) AS [{0}]", True, "'{0}'", "HH:mm:ss")

    DataTypes.AddDataType("time(0)", DbExcelType.TimeType, DbType.Time, "{0}", "DATEADD(DAY, -1, CAST([{0}] AS DATETIME)) AS [{0}]", True, "'{0}'", "HH:mm:ss")
    DataTypes.AddDataType("time(1)", DbExcelType.TimeType, DbType.Time, "{0}", "DATEADD(DAY, -1, CAST([{0}] AS DATETIME)) AS [{0}]", True, "'{0}'", "HH:mm:ss.fff")
    DataTypes.AddDataType("time(2)", DbExcelType.TimeType, DbType.Time, "{0}", "DATEADD(DAY, -1, CAST([{0}] AS DATETIME)) AS [{0}]", True, "'{0}'", "HH:mm:ss.fff")
    DataTypes.AddDataType("time(3)", DbExcelType.TimeType, DbType.Time, "{0}", "DATEADD(DAY, -1, CAST([{0}] AS DATETIME)) AS [{0}]", True, "'{0}'", "HH:mm:ss.fff")
    DataTypes.AddDataType("time(4)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "HH:mm:ss.fffffff")
    DataTypes.AddDataType("time(5)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "HH:mm:ss.fffffff")
    DataTypes.AddDataType("time(6)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "HH:mm:ss.fffffff")
    DataTypes.AddDataType("time(7)", DbExcelType.TimeType, DbType.Time, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", True, "'{0}'", "HH:mm:ss.fffffff")

    ' All character types use the N'…' Unicode literal, including varchar and char.
    DataTypes.AddDataType("nvarchar", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, "N'{0}'", Nothing)
    DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.AnsiString, "{0}({1})", ColumnNameFormat, True, "N'{0}'", Nothing)
    DataTypes.AddDataType("nchar", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, "N'{0}'", Nothing)
    DataTypes.AddDataType("char", DbExcelType.StringType, DbType.AnsiStringFixedLength, "{0}({1})", ColumnNameFormat, True, "N'{0}'", Nothing)
    DataTypes.AddDataType("sysname", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, "N'{0}'", Nothing)

    ' The "(-1)" names are the max-length types, declared literally as varchar(max) or
    ' nvarchar(max). Values longer than 32767 characters are read back as the text '<...>' instead
    ' of their content.
    DataTypes.AddDataType("varchar(-1)", DbExcelType.StringType, DbType.AnsiString, "varchar(max)", "CASE WHEN LEN([{0}]) > 32767 THEN '<...>' ELSE [{0}] END AS [{0}]", False, "N'{0}'", Nothing)
    DataTypes.AddDataType("nvarchar(-1)", DbExcelType.StringType, DbType.String, "nvarchar(max)", "CASE WHEN LEN([{0}]) > 32767 THEN '<...>' ELSE [{0}] END AS [{0}]", False, "N'{0}'", Nothing)

    ' DATALENGTH counts bytes. For ntext the limit of 65534 bytes equals 32767 two-byte
    ' characters, which matches the character limit used for text and the max types.
    DataTypes.AddDataType("text", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN DATALENGTH([{0}]) > 32767 THEN '<...>' ELSE [{0}] END AS [{0}]", False, "N'{0}'", Nothing)
    DataTypes.AddDataType("ntext", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN DATALENGTH([{0}]) > 65534 THEN '<...>' ELSE [{0}] END AS [{0}]", False, "N'{0}'", Nothing)

    ' xml cannot be measured with LEN directly, so it is converted to NVARCHAR(MAX) both for the
    ' length test and for the value returned.
    DataTypes.AddDataType("xml", DbExcelType.StringType, DbType.Xml, "{0}", "CASE WHEN LEN(CAST([{0}] AS NVARCHAR(MAX))) > 32767 THEN '<...>' ELSE CAST([{0}] AS NVARCHAR(MAX)) END AS [{0}]", False, "'{0}'", Nothing)

    DataTypes.AddDataType("sql_variant", DbExcelType.VariantType, DbType.Object, "{0}", ColumnNameFormat, True, "{0}", Nothing)

    ' Read as text, and written as a quoted literal such as
    ' '6F9619FF-8B86-D011-B42D-00C04FC964FF'.
    DataTypes.AddDataType("uniqueidentifier", DbExcelType.GuidType, DbType.Guid, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", False, "'{0}'", Nothing)

    DataTypes.AddDataType("hierarchyid", DbExcelType.StringType, DbType.Binary, "{0}", "CAST([{0}] AS VARCHAR(255)) AS [{0}]", False, "'{0}'", Nothing)

    ' timestamp and rowversion are 8-byte values, so they are read as BIGINT and have no literal
    ' pattern for writing.
    DataTypes.AddDataType("timestamp", DbExcelType.NotSupported, DbType.Binary, "{0}", "CAST([{0}] AS BIGINT) AS [{0}]", False, Nothing, Nothing)
    DataTypes.AddDataType("rowversion", DbExcelType.NotSupported, DbType.Binary, "{0}", "CAST([{0}] AS BIGINT) AS [{0}]", False, Nothing, Nothing)

    ' Binary types and the types after them register no read expression and no literal pattern.
    DataTypes.AddDataType("binary", DbExcelType.NotSupported, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
    DataTypes.AddDataType("varbinary", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
    DataTypes.AddDataType("image", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)

    DataTypes.AddDataType("table", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
    DataTypes.AddDataType("cursor", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)

    DataTypes.AddDataType("geography", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
    DataTypes.AddDataType("geometry", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)

  End Sub

#End Region

End Class
