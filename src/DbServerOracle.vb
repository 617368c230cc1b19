' Acts as the Oracle back end of a generic database-server abstraction: it fills the base class
' with Oracle capabilities, identifier and parameter formats, script templates and a table of
' Oracle data types. The constructor sets every flag and format first and then calls
' RegisterDataTypes and RegisterVariantDataType. After that, the base class and its callers read
' those settings to build queries and scripts. GenerateCreateTableSql is the one override here. It
' writes a script that recreates a table, adding a sequence and a before-insert trigger when a
' column is marked identity or row-guid.
Imports System.Text

Public Class DbServerOracle
	Inherits DbServer

	''' <summary>
	''' Friend, so instances can only be created inside this assembly. The order matters: the
	''' formats and ExecuteFormats entries are set before the two Register calls, and
	''' RegisterDataTypes sets ColumnNameFormat itself before it uses it.
	''' </summary>
	Friend Sub New()
		MyBase.New(DbServerType.Oracle)

		Name = "Oracle Database"

		_Queries = New DbServerQueriesOracle()

		DefaultProvider = "Provider=ORAOLEDB"

		PortDelimiter = ":"

		IsServerSupported = True
		' A connection needs a non-empty server entry. There is no separate database choice, and
		' no database list is discovered.
		IsServerEmptySupported = False
		IsDatabaseSupported = False
		IsDatabaseDiscoverable = False

		IsFileNameSupported = False
		IsIntegratedSecuritySupported = True
		IsIntegratedSecurityByDefault = False

		IsUserNameSupported = True
		IsPasswordSupported = True
		' Integrated security is offered but off by default, so a user name and password are
		' expected unless the user switches it on.
		IsPasswordRequired = True

		IsServerNameCaseSensitive = False

		IsSqlDB = True
		IsStoredProcedureSupported = True

		' Objects are always addressed as schema plus name, which is why GenerateCreateTableSql
		' qualifies every object it writes.
		IsSchemaRequired = True
		IsSchemaSupported = True

		' Object and column names are treated as uppercase, which matches the quoted uppercase
		' identifiers used in the formats below.
		IsDatabaseObjectInUppercase = True
		IsDatabaseObjectInLowercase = False

		IsColumnNameInUppercase = True
		IsColumnNameInLowercase = False

		IsHandlers2Supported = True

		InformationSchemaObjectParameters = "SYS.ALL_ARGUMENTS"

		MyBase.FileNameFilter = FileNameFilter

		' Identifiers are wrapped in double quotes, so ORDERS becomes "ORDERS". Inside double
		' quotes Oracle keeps the exact case.
		MyBase.ObjectNameFormat = """{0}"""
		' Named argument notation: argument P_ID is written as "P_ID => " and its value follows.
		MyBase.ParameterNameFormat = "{0} => "
		' In generated code a parameter named ID becomes the bind variable :ID.
		MyBase.CodeParameterFormat = ":{0}"

		' Group 1 captures a colon-prefixed word only when a listed delimiter comes before it and
		' another comes after it. In "WHERE ID = :ID;" the space before and the ';' after give
		' ":ID". A name at the very end of the text, with nothing after it, is not matched.
		MyBase.SqlParameterPattern = "[ (,>+-/*<=](:\w+)[ ),+-/*;\r\n]"

		' With {0} = PKG.PROC and {1} = 1, 'A', this gives "BEGIN PKG.PROC (1, 'A'); END;"
		' followed by a line holding only "/", which ends the PL/SQL block in script runners.
		MyBase.ExecuteProcedureFormat = "BEGIN {0} ({1}); END;" & vbNewLine & "/" & vbNewLine

		' The doubled braces are String.Format escapes, so a procedure P with argument 1 yields
		' "{CALL P (1)};".
		ExecuteFormats.Add("PROCEDURE", "{{CALL {0} ({1})}};" & vbNewLine)
		' A function is evaluated by selecting it from the one-row DUAL table, for example "SELECT
		' F (1) FROM DUAL;".
		ExecuteFormats.Add("FUNCTION", "SELECT {0} ({1}) FROM DUAL;" & vbNewLine)

		ExecuteFormats.Add("PROCEDURE_NET", ExecuteProcedureFormat)
		' Reads the FUNCTION entry added two lines above, so this line must stay after that Add.
		ExecuteFormats.Add("FUNCTION_NET", ExecuteFormats("FUNCTION"))

		' Statements in generated scripts end with ';', and progress messages are written as
		' prompt lines.
		MyBase.ScriptBatchTerminator = ";"
		MyBase.ScriptPrintCommand = "prompt"

		' {0} is the record count, so 250 gives "prompt Processed 250 total records" followed by a
		' blank line.
		MyBase.PrintTotalFormat = "prompt Processed {0} total records" & vbNewLine & vbNewLine

		' Builds one SELECT-list row that describes a parameter in the column shape of
		' SYS.ALL_ARGUMENTS. The placeholders are owner, object name, position, argument name and
		' data type. Every such row is marked 'IN'. The "0 + NULL" columns give numeric NULLs for
		' length, precision and radix.
		MyBase.InformationSchemaObjectParameterFormatString = " '{0}' AS OWNER, '{1}' AS OBJECT_NAME, {2} AS POSITION, 'IN' AS IN_OUT, '{3}' AS ARGUMENT_NAME, '{4}' AS DATA_TYPE, 0 + NULL AS CHAR_LENGTH, 0 + NULL AS DATA_PRECISION, 0 + NULL AS RADIX"

		RegisterDataTypes()
		RegisterVariantDataType()
	End Sub

	''' <summary>
	''' The script is written in this order: an optional DROP TABLE, the CREATE TABLE with a primary
	''' key constraint, then a sequence and a trigger when needed. Each step is followed by a prompt
	''' line. Only one identity or row-guid column name is kept: if several fields are flagged, the
	''' last one flagged wins. The seed becomes the sequence's START WITH value.
	''' </summary>
	Public Overrides Function GenerateCreateTableSql(schema As [String], name As [String], isNewSchema As Boolean, isNewTable As Boolean, fields As IEnumerable(Of IDbCreateTableFieldInfo), seed As Integer) As [String]
		' A null field list is rejected at once. An empty list still produces a CREATE TABLE.
		If fields Is Nothing Then
			Throw New ArgumentNullException("fields")
		End If

		Dim [script] As New StringBuilder()

		Dim primaryKeys As New StringBuilder()

		Dim isIdentity As [Boolean] = False
		Dim isRowGuid As [Boolean] = False
		Dim identityOrRowGuidFieldName As String = [String].Empty

		' isNewTable = False means the table already exists, so it is dropped first. The same flag
		' later decides whether the old sequence is dropped.
		If Not isNewTable Then
			[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "DROP TABLE ""{0}"".""{1}"";", schema, name))
			[script].AppendLine()

			[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "prompt Table {0}.{1} has been dropped", schema, name))
			[script].AppendLine()
		End If

		' Schema and table are both quoted, so their case is kept exactly as passed in.
		[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "CREATE TABLE ""{0}"".""{1}"" (", schema, name))

		isIdentity = False
		isRowGuid = False

		For Each fi In fields
			With fi

				' Fields with a null or empty name are skipped entirely: no column line and no key
				' entry.
				If Not [String].IsNullOrEmpty(.FieldName) Then
					' Identity, row-guid and key columns all get NOT NULL. The checks run in that
					' order, so a field that is both identity and key takes this branch. The
					' separate IsPrimaryKey test below still adds it to the key list.
					If .IsIdentity Then
						isIdentity = True
						identityOrRowGuidFieldName = .FieldName
						[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))

					ElseIf .IsRowGuidCol Then
						isRowGuid = True
						identityOrRowGuidFieldName = .FieldName
						[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))

					ElseIf .IsPrimaryKey Then
						[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))

					Else
						' Any other column is left nullable, and its line also ends with a comma.
						[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    ""{0}"" {1},", .FieldName, .DataType))
					End If

					' Key names are joined with ", " in field order, so ID then CODE gives "ID",
					' "CODE".
					If .IsPrimaryKey Then
						If primaryKeys.Length > 0 Then
							primaryKeys.Append(", ")
						End If

						primaryKeys.Append(String.Format(Globalization.CultureInfo.InvariantCulture, """{0}""", .FieldName))
					End If
				End If

			End With
		Next fi

		' The constraint is written when some field is IsPrimaryKey, and its list holds only
		' those fields. The name uses the table alone, so table ORDERS gives "PK_ORDERS" in any
		' schema. With no key field, the comma of the last column line is taken off instead.
		If primaryKeys.Length > 0 Then
			[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, " CONSTRAINT ""PK_{0}"" PRIMARY KEY ({1})", name, primaryKeys.ToString()))
		Else
			RemoveLastComma([script])
		End If

		' Closes the column list. At this point the last line is either the constraint or a column
		' with its trailing comma removed.
		[script].AppendLine(");")
		[script].AppendLine()

		[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "prompt Table {0}.{1} has been created", schema, name))

		' The sequence name is built from the table and the column: table ORDERS, column ID and
		' seed 1 give "SQ_ORDERS_ID" START WITH 1 in the given schema.
		If isIdentity Then
			If Not isNewTable Then
				[script].AppendLine()
				[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "DROP SEQUENCE ""{0}"".""SQ_{1}_{2}"";", schema, name, identityOrRowGuidFieldName))
				[script].AppendLine()

				[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "prompt Sequence {0}.SQ_{1}_{2} has been dropped", schema, name, identityOrRowGuidFieldName))
			End If

			[script].AppendLine()
			[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "CREATE SEQUENCE ""{0}"".""SQ_{1}_{2}"" START WITH {3};", schema, name, identityOrRowGuidFieldName, seed))
			[script].AppendLine()

			[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "prompt Sequence {0}.SQ_{1}_{2} has been created", schema, name, identityOrRowGuidFieldName))
		End If

		' The trigger fills the tracked column only when an insert leaves it NULL, so values
		' supplied explicitly are kept.
		If isIdentity OrElse isRowGuid Then
			[script].AppendLine()
			[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "CREATE OR REPLACE TRIGGER ""{0}"".""TBIUR_{1}_{2}""", schema, name, identityOrRowGuidFieldName))
			[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "BEFORE INSERT ON ""{0}"".""{1}""", schema, name))
			[script].AppendLine("FOR EACH ROW")
			[script].AppendLine("BEGIN")
			[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "  IF :new.""{0}"" IS NULL THEN", identityOrRowGuidFieldName))
			If isIdentity Then
				' The sequence name here has no schema prefix, unlike the CREATE SEQUENCE line
				' above.
				[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    SELECT ""SQ_{0}_{1}"".NEXTVAL INTO :new.""{1}"" FROM dual;", name, identityOrRowGuidFieldName))
			Else
				' A row-guid column gets SYS_GUID(), which returns a RAW(16) value. RAW(16) is
				' also the type registered as a GUID in RegisterDataTypes.
				[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "    SELECT SYS_GUID() INTO :new.""{0}"" FROM dual;", identityOrRowGuidFieldName))
			End If
			[script].AppendLine("  END IF;")
			[script].AppendLine("END;")
			' The lone "/" ends the trigger's PL/SQL block, just as in ExecuteProcedureFormat.
			[script].AppendLine("/")
			[script].AppendLine()

			[script].AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "prompt Trigger {0}.TBIUR_{1}_{2} has been created", schema, name, identityOrRowGuidFieldName))
			[script].AppendLine()
		End If

		Return [script].ToString()
	End Function

	''' <summary>
	''' The preamble fixes the session date and timestamp formats. Quoted date literals written with
	''' the .NET patterns below then parse: "yyyy-MM-dd HH:mm:ss" matches 'YYYY-MM-DD HH24:MI:SS'.
	''' </summary>
	Protected Sub RegisterDataTypes()
		MyBase.QueryPreamble = "ALTER SESSION SET NLS_DATE_FORMAT='YYYY-MM-DD HH24:MI:SS';" & vbNewLine & "ALTER SESSION SET NLS_TIMESTAMP_FORMAT='YYYY-MM-DD HH24:MI:SSXFF';" & vbNewLine & "ALTER SESSION SET NLS_TIMESTAMP_TZ_FORMAT='YYYY-MM-DD HH24:MI:SSXFF TZH:TZM';" & vbNewLine

		MyBase.DataTypes.IsDataTypeInUppercase = True
		' Set before the first AddDataType call because most registrations pass ColumnNameFormat
		' as the way a column is selected.
		MyBase.ColumnNameFormat = """{0}"""

		MyBase.DataTypes.AddDataType("FLOAT", DbExcelType.[DoubleType], System.Data.DbType.[Double], "{0}", ColumnNameFormat, True, "{0}", "G")
		MyBase.DataTypes.AddDataType("BINARY_FLOAT", DbExcelType.[DoubleType], System.Data.DbType.[Single], "{0}", ColumnNameFormat, True, "{0}", "G")
		MyBase.DataTypes.AddDataType("BINARY_DOUBLE", DbExcelType.[DoubleType], System.Data.DbType.[Double], "{0}", ColumnNameFormat, True, "{0}", "G")
		' NUMBER is the only numeric type whose declaration template uses {2} and {3} after the
		' type name. The float types use the name alone.
		MyBase.DataTypes.AddDataType("NUMBER", DbExcelType.[DoubleType], System.Data.DbType.[Decimal], "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")

		' DATE values are written as plain quoted text in the NLS_DATE_FORMAT set by the preamble,
		' not as typed literals.
		MyBase.DataTypes.AddDataType("DATE", DbExcelType.[DateType], System.Data.DbType.[Date], "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
		' Timestamps use typed timestamp'...' literals. Precisions 0 and below format whole
		' seconds, 1 to 3 use "fff", and 4 to 9 use "fffffff", the seven fractional digits .NET
		' can hold.
		MyBase.DataTypes.AddDataType("TIMESTAMP", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss")
		MyBase.DataTypes.AddDataType("TIMESTAMP(0)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss")
		MyBase.DataTypes.AddDataType("TIMESTAMP(1)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(2)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(3)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
		' From precision 4 upward the column is selected as CAST("X" AS VARCHAR2(255)) AS "X", so
		' it comes back as text under its own name and maps to DateTime2.
		MyBase.DataTypes.AddDataType("TIMESTAMP(4)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(5)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(6)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(7)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(8)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(9)", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		' WITH LOCAL TIME ZONE uses the same literals and precision split as plain TIMESTAMP,
		' without an offset.
		MyBase.DataTypes.AddDataType("TIMESTAMP WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss")
		MyBase.DataTypes.AddDataType("TIMESTAMP(0) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss")
		MyBase.DataTypes.AddDataType("TIMESTAMP(1) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(2) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(3) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(4) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(5) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(6) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(7) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(8) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
		MyBase.DataTypes.AddDataType("TIMESTAMP(9) WITH LOCAL TIME ZONE", DbExcelType.[DateTimeType], System.Data.DbType.[DateTime2], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")

		' "zzz" writes the offset as +hh:mm, matching TZH:TZM in NLS_TIMESTAMP_TZ_FORMAT. Every
		' precision except the unsized type is also selected through a VARCHAR2 cast.
		MyBase.DataTypes.AddDataType("TIMESTAMP WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", ColumnNameFormat, True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(0) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(1) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fff zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(2) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fff zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(3) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fff zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(4) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(5) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(6) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(7) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(8) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff zzz")
		MyBase.DataTypes.AddDataType("TIMESTAMP(9) WITH TIME ZONE", DbExcelType.[DateTimeOffsetType], System.Data.DbType.[DateTimeOffset], "{0}", "CAST(""{0}"" AS VARCHAR2(255)) AS ""{0}""", True, "timestamp'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff zzz")

		' Character types declare their size with {1} after the name, for example VARCHAR2 with 50
		' gives VARCHAR2(50). Their values are single-quoted.
		MyBase.DataTypes.AddDataType("NVARCHAR2", DbExcelType.[StringType], System.Data.DbType.[String], "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("VARCHAR2", DbExcelType.[StringType], System.Data.DbType.[String], "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("NCHAR", DbExcelType.[StringType], System.Data.DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("CHAR", DbExcelType.[StringType], System.Data.DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
		' A value longer than 32767 characters is selected as the text <...> instead of its
		' content. Literals are wrapped in TO_CLOB, and NCLOB below does the same with TO_NCLOB.
		MyBase.DataTypes.AddDataType("CLOB", DbExcelType.[StringType], System.Data.DbType.[String], "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN TO_CLOB('<...>') ELSE ""{0}"" END AS ""{0}""", False, "TO_CLOB('{0}')", Nothing)
		MyBase.DataTypes.AddDataType("NCLOB", DbExcelType.[StringType], System.Data.DbType.[String], "{0}", "CASE WHEN LENGTH(""{0}"") > 32767 THEN TO_NCLOB('<...>')  ELSE ""{0}"" END AS ""{0}""", False, "TO_NCLOB('{0}')", Nothing)
		' No select expression and no literal format, and the type is marked not supported.
		MyBase.DataTypes.AddDataType("LONG", DbExcelType.NotSupported, System.Data.DbType.[String], "{0}", Nothing, False, Nothing, Nothing)
		' RAW is read as hex text through RAWTOHEX and written back through HEXTORAW. RAW(16) is
		' registered as its own name so it can map to the GUID type.
		MyBase.DataTypes.AddDataType("RAW", DbExcelType.[StringType], System.Data.DbType.[String], "{0}({1})", "RAWTOHEX(""{0}"") AS ""{0}""", False, "HEXTORAW('{0}')", Nothing)
		MyBase.DataTypes.AddDataType("RAW(16)", DbExcelType.[GuidType], System.Data.DbType.[String], "{0}({1})", "RAWTOHEX(""{0}"") AS ""{0}""", False, "HEXTORAW('{0}')", Nothing)
		' ROWID and UROWID are selected as-is but flagged not supported.
		MyBase.DataTypes.AddDataType("ROWID", DbExcelType.NotSupported, System.Data.DbType.[Object], "{0}", ColumnNameFormat, False, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("UROWID", DbExcelType.NotSupported, System.Data.DbType.[Object], "{0}({1})", ColumnNameFormat, False, "'{0}'", Nothing)

		' Year-to-month intervals, each precision from 0 to 9 listed by name, are handled as
		' quoted strings.
		MyBase.DataTypes.AddDataType("INTERVAL YEAR TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(0) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(1) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(2) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(3) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(4) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(5) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(6) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(7) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(8) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)
		MyBase.DataTypes.AddDataType("INTERVAL YEAR(9) TO MONTH", DbExcelType.[StringType], System.Data.DbType.[Object], "{0}", ColumnNameFormat, True, "'{0}'", Nothing)

		' REF CURSOR gets its own type, flagged like the other types that take no part in plain
		' value handling.
		MyBase.DataTypes.AddDataType("REF CURSOR", DbExcelType.[RefCursor], System.Data.DbType.[Object], "{0}", ColumnNameFormat, False, "'{0}'", Nothing)

		' BLOB is binary with no select expression or literal format. LONG RAW below is the same
		' but not supported.
		MyBase.DataTypes.AddDataType("BLOB", DbExcelType.[ImageType], System.Data.DbType.[Binary], "{0}", Nothing, False, Nothing, Nothing)
		MyBase.DataTypes.AddDataType("LONG RAW", DbExcelType.NotSupported, System.Data.DbType.[Binary], "{0}", Nothing, False, Nothing, Nothing)

		'Not supported data types
		MyBase.DataTypes.AddDataType("BFILE", DbExcelType.NotSupported, System.Data.DbType.[Object], "{0}", Nothing, False, Nothing, Nothing)
		' Unlike the year-to-month intervals, day-to-second intervals are registered as not
		' supported.
		MyBase.DataTypes.AddDataType("INTERVAL DAY TO SECOND", DbExcelType.NotSupported, System.Data.DbType.[Object], "{0}", Nothing, False, Nothing, Nothing)
	End Sub

End Class
