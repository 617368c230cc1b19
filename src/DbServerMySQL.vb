' Describes the MySQL dialect to the shared DbServer base. The constructor sets capability flags
' and SQL text templates: backtick-quoted names, colon-prefixed parameters, CALL for procedures
' and SELECT for functions, insert/update/delete row formats, and "-- print" lines as script
' messages. It then registers the MySQL type names with their Excel and DbType mappings.
' GenerateCreateTableSql builds a complete script: an optional CREATE SCHEMA, an optional DROP
' TABLE, the CREATE TABLE with its primary key, and an optional insert trigger for a row-guid
' column.
Imports System.Text

Public Class DbServerMySQL
	Inherits DbServer

	''' <summary>
	''' Friend, so instances are made only inside this assembly. Flags and formats are set before
	''' RegisterDataTypes runs, and RegisterVariantDataType is called last.
	''' </summary>
	Friend Sub New()
		MyBase.New(DbServerType.MySql)
		Name = "MySQL"
		_Queries = New DbServerQueriesMySql()
		DefaultProvider = Nothing
		PortDelimiter = ";Port="
		IsServerSupported = True
		IsServerEmptySupported = True
		IsDatabaseSupported = True
		IsDatabaseDiscoverable = True
		IsFileNameSupported = False
		IsIntegratedSecuritySupported = False
		IsIntegratedSecurityByDefault = False
		IsUserNameSupported = True
		IsPasswordSupported = True
		IsPasswordRequired = False
		IsServerNameCaseSensitive = False
		IsSqlDB = True
		IsStoredProcedureSupported = True
		IsSchemaRequired = False
		IsSchemaSupported = True
		IsDatabaseObjectInUppercase = False
		IsDatabaseObjectInLowercase = True
		IsColumnNameInUppercase = False
		IsColumnNameInLowercase = False
		IsHandlers2Supported = False
		InformationSchemaObjectParameters = Nothing
		FileNameFilter = "All files (*.*)|*.*"
		ObjectNameFormat = "`{0}`"
		ParameterNameFormat = ""
		CodeParameterFormat = ":{0}"
		' Matches a colon-prefixed word only when a listed character sits on each side. For "where
		' id = :id;" the space before and the semicolon after let group 1 capture ":id". A
		' parameter at the very start or end of the text, with no neighbouring character, is not
		' matched.
		SqlParameterPattern = "[ (,>+-/*<=](:\w+)[ ),+-/*;\r\n]"
		ExecuteProcedureFormat = "CALL {0} ({1});" & ControlChars.NewLine
		ExecuteFormats.Item("FUNCTION") = "SELECT {0} ({1});" & ControlChars.NewLine
		' The .NET-style function call reuses the plain function format, so both produce "SELECT
		' name (args);".
		ExecuteFormats.Item("FUNCTION_NET") = ExecuteFormats("FUNCTION")
		ScriptBatchTerminator = ";"
		ScriptPrintCommand = "-- print"
		InsertRowFormat = "insert into {0} ({1}) values ({2});" & ControlChars.NewLine
		UpdateRowFormat = "update {0} set {1} where {2};" & ControlChars.NewLine
		DeleteRowFormat = "delete from {0} where {1};" & ControlChars.NewLine
		PrintTotalFormat = "-- print Processed {0} total records;" & ControlChars.NewLine
		' Builds one row shaped like an information-schema parameter row with mode fixed to 'IN'.
		' "0 + NULL" gives NULL through a numeric expression, so the length, precision and scale
		' columns are numeric-typed rather than bare NULL literals.
		InformationSchemaObjectParameterFormatString = " '{0}' AS SPECIFIC_SCHEMA, '{1}' AS SPECIFIC_NAME, {2} AS ORDINAL_POSITION, 'IN' AS PARAMETER_MODE, '{3}' AS PARAMETER_NAME, '{4}' AS DATA_TYPE, 0 + NULL AS CHARACTER_MAXIMUM_LENGTH, 0 + NULL AS NUMERIC_PRECISION, 0 + NULL AS NUMERIC_SCALE"
		_ParamListParser = AddressOf DbMySQL.ParamListParser

		Me.RegisterDataTypes()
		Me.RegisterVariantDataType()
	End Sub

	''' <summary>
	''' Throws ArgumentNullException when fields is Nothing. Schema and name are placed inside
	''' backticks as given, and fields with an empty or null name are skipped.
	''' </summary>
	Public Overrides Function GenerateCreateTableSql(ByVal schema As String, ByVal name As String, ByVal isNewSchema As Boolean, ByVal isNewTable As Boolean, ByVal fields As IEnumerable(Of IDbCreateTableFieldInfo), ByVal [seed] As Integer) As String
		If fields Is Nothing Then Throw New ArgumentNullException("fields")

		Dim sql As New StringBuilder()
		Dim pk As New StringBuilder()
		Dim rowGuidTrigger As String = Nothing

		If isNewSchema Then
			sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "CREATE SCHEMA `{0}`;", schema))
			sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "-- print Schema {0} has been created;", schema))
			sql.AppendLine()
		End If

		' A table that is not new is dropped first, so the script recreates it rather than failing
		' on an existing name.
		If Not isNewTable Then
			sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "DROP TABLE `{0}`.`{1}`;", schema, name))
			sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been dropped;", schema, name))
			sql.AppendLine()
		End If

		sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "CREATE TABLE `{0}`.`{1}` (", schema, name))
		For Each f As IDbCreateTableFieldInfo In fields
			If Not String.IsNullOrEmpty(f.FieldName) Then
				' The branches are tried in order: identity, then row-guid, then primary key. A
				' field that is both identity and key gets AUTO_INCREMENT here and still joins the
				' key list below, because that check is separate.
				If f.IsIdentity Then
					sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "    `{0}` {1} NOT NULL AUTO_INCREMENT,", f.FieldName, f.DataType))

				ElseIf f.IsRowGuidCol Then
					' The trigger sets the column to uuid() when ASCII of the inserted value is 0,
					' which MySQL returns for an empty string. When several fields are row-guid
					' columns, each one overwrites this variable, so only the last field's trigger
					' reaches the script.
					rowGuidTrigger = ControlChars.NewLine & String.Format(System.Globalization.CultureInfo.InvariantCulture, "CREATE TRIGGER `{0}`.`before_insert_{1}` BEFORE INSERT ON `{0}`.`{1}` FOR EACH ROW IF ASCII(new.`{2}`)=0 THEN SET new.`{2}` = uuid(); END IF;", schema, name, f.FieldName) & ControlChars.NewLine & ControlChars.NewLine & String.Format(System.Globalization.CultureInfo.InvariantCulture, "-- print Trigger {0}.before_insert_{1} has been created;", schema, name)
					sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "    `{0}` {1} NOT NULL,", f.FieldName, f.DataType))

				ElseIf f.IsPrimaryKey Then
					sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "    `{0}` {1} NOT NULL,", f.FieldName, f.DataType))

				Else
					sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "    `{0}` {1},", f.FieldName, f.DataType))
				End If

				If f.IsPrimaryKey Then
					' Key names are joined with ", ". For key fields id and code, pk becomes
					' "`id`, `code`", giving "PRIMARY KEY (`id`, `code`)".
					If pk.Length > 0 Then pk.Append(", ")
					pk.Append(String.Format(System.Globalization.CultureInfo.InvariantCulture, "`{0}`", f.FieldName))
				End If
			End If
		Next

		' Every column line ends with a comma, so this clause must come last inside the
		' parentheses. With no key column, the comma of the last column line is taken off instead.
		If pk.Length > 0 Then
			sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "  PRIMARY KEY ({0})", pk.ToString()))
		Else
			RemoveLastComma(sql)
		End If
		sql.AppendLine(");")
		sql.AppendLine()
		sql.AppendLine(String.Format(System.Globalization.CultureInfo.InvariantCulture, "-- print Table {0}.{1} has been created;", schema, name))
		' The trigger text is appended after the CREATE TABLE, because the trigger refers to the
		' table and needs it to exist.
		If rowGuidTrigger IsNot Nothing Then sql.AppendLine(rowGuidTrigger)
		sql.AppendLine()

		Return sql.ToString()
	End Function

#Region " Source file generation "

	''' <summary>
	''' Registers each MySQL type in lowercase, matching IsDataTypeInLowercase. Entries differ
	''' mainly in their definition template and in the expression used to read the column. Most
	''' types read through ColumnNameFormat, while time and the larger text types use custom
	''' expressions.
	''' </summary>
	Protected Sub RegisterDataTypes()
		DataTypes.IsDataTypeInLowercase = True
		' Set before the AddDataType calls, since each call passes the current ColumnNameFormat
		' value.
		Me.ColumnNameFormat = "`{0}`"
		DataTypes.AddDataType("int", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, "{0}", "G")
		DataTypes.AddDataType("tinyint", DbExcelType.IntegerType, DbType.Byte, "{0}", ColumnNameFormat, True, "{0}", "G")
		DataTypes.AddDataType("smallint", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, "{0}", "G")
		' mediumint is mapped to DbType.Int64, the same as bigint.
		DataTypes.AddDataType("mediumint", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, "{0}", "G")
		DataTypes.AddDataType("bigint", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, "{0}", "G")
		' year uses the {2} slot of the definition template, unlike the other integer types, which
		' take no size.
		DataTypes.AddDataType("year", DbExcelType.IntegerType, DbType.Int16, "{0}({2})", ColumnNameFormat, True, "{0}", "G")

		DataTypes.AddDataType("bit", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, "{0}", Nothing)
		DataTypes.AddDataType("decimal", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")
		DataTypes.AddDataType("float", DbExcelType.DoubleType, DbType.Double, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")
		DataTypes.AddDataType("double", DbExcelType.DoubleType, DbType.Double, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")

		' Reads a time as a fraction of a day. For 12:00:00, TIME_TO_SEC gives 43200, and
		' 1.0000000*43200/86400 = 0.5. The 1.0000000 factor keeps the division decimal.
		DataTypes.AddDataType("time", DbExcelType.TimeType, DbType.Time, "{0}", "1.0000000*TIME_TO_SEC(`{0}`)/86400 AS `{0}`", True, "'{0}'", "HH:mm:ss")
		DataTypes.AddDataType("date", DbExcelType.DateType, DbType.Date, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd")
		DataTypes.AddDataType("datetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
		DataTypes.AddDataType("timestamp", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss")

		DataTypes.AddDataType("varchar", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
		DataTypes.AddDataType("char", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
		DataTypes.AddDataType("tinytext", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, False, "'{0}'", Nothing)
		' Text longer than 32767 characters is read back as the literal '<...>' instead of the
		' value. A 40000-character value yields '<...>', while a 100-character value is returned
		' unchanged.
		DataTypes.AddDataType("text", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN CHAR_LENGTH(`{0}`) > 32767 THEN '<...>' ELSE `{0}` END AS `{0}`", False, "'{0}'", Nothing)
		DataTypes.AddDataType("mediumtext", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN CHAR_LENGTH(`{0}`) > 32767 THEN '<...>' ELSE `{0}` END AS `{0}`", False, "'{0}'", Nothing)
		DataTypes.AddDataType("longtext", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN CHAR_LENGTH(`{0}`) > 32767 THEN '<...>' ELSE `{0}` END AS `{0}`", False, "'{0}'", Nothing)
		DataTypes.AddDataType("enum", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		DataTypes.AddDataType("set", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, "'{0}'", Nothing)

		' Blob types pass Nothing for the read expression and the value formats. They are mapped
		' to the image Excel type and DbType.Binary.
		DataTypes.AddDataType("blob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("tinyblob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("mediumblob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("longblob", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
		' Fixed-length binary is marked NotSupported for Excel, while varbinary below is mapped to
		' the image type.
		DataTypes.AddDataType("binary", DbExcelType.NotSupported, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("varbinary", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)

		' Every spatial type is registered as DbType.Object with no read expression and no value
		' format, and is marked NotSupported for Excel.
		DataTypes.AddDataType("geometry", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("point", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("linestring", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("polygon", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("multipoint", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("multilinestring", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("multipolygon", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
		DataTypes.AddDataType("geometrycollection", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)
	End Sub

#End Region

End Class
