' Sets up the DB2 dialect used by the shared DbServer machinery and builds CREATE TABLE scripts
' for it. The constructor runs after the base constructor and fills in capability flags, name
' quoting, parameter syntax, templates for running routines and scripts, and finally the data type
' catalogue. RegisterDataTypes must run after ColumnNameFormat is known, because each registration
' is given that value as it stands at the call. The script lines the generator emits use ";"
' terminators and "echo" progress lines, which match ScriptBatchTerminator and ScriptPrintCommand
' set here.
Imports System.Globalization
Imports System.Text

Public Class DbServerDB2
    Inherits DbServer

#Region " Constructors and destructors "

    Friend Sub New()
        ' Every setting below is assigned after the base constructor has finished, so these values
        ' are the ones the object ends up with.
        MyBase.New(DbServerType.DB2)

        Name = "IBM DB2"

        _Queries = New DbServerQueriesDB2

        DefaultProvider = "Provider=IBMDADB2"

        PortDelimiter = ":"

        IsServerSupported = True
        IsServerEmptySupported = False
        IsDatabaseSupported = True
        IsDatabaseDiscoverable = False
        IsFileNameSupported = False
        IsIntegratedSecuritySupported = True
        IsIntegratedSecurityByDefault = False
        IsUserNameSupported = True
        IsPasswordSupported = True
        IsPasswordRequired = True
        IsServerNameCaseSensitive = False
        IsSqlDB = True

        IsStoredProcedureSupported = True
        ' The generated table script always qualifies the table as "schema"."table", which fits
        ' this requirement.
        IsSchemaRequired = True
        IsSchemaSupported = True
        IsDatabaseObjectInUppercase = False
        IsDatabaseObjectInLowercase = False
        IsColumnNameInUppercase = True
        IsColumnNameInLowercase = False

        IsHandlers2Supported = True

        InformationSchemaObjectParameters = "SYSCAT.ROUTINEPARMS"

        FileNameFilter = FileNameFilter
        ' Names are wrapped in double quotes, so a name keeps its exact case instead of being
        ' folded by the server.
        ObjectNameFormat = """{0}"""
        ' Builds DB2 named-argument syntax: a parameter P1 becomes "P1 => ", and the value follows
        ' it.
        ParameterNameFormat = "{0} => "
        CodeParameterFormat = ":{0}"
        ' The group captures a colon-prefixed word only when a delimiter sits on each side. In
        ' "WHERE ID = :ID;" the space before and the semicolon after let it capture ":ID".
        SqlParameterPattern = "[ (,>+-/*<=](:\w+)[ ),+-/*;\r\n]"

        ' {0} takes the routine name and {1} the argument list, so a procedure P with arguments 1,
        ' 2 renders as "CALL P (1, 2);".
        ExecuteProcedureFormat = "CALL {0} ({1});" & vbNewLine
        ' SYSIBM.SYSDUMMY1 is DB2's one-row catalogue table, so a scalar call returns exactly one
        ' row. Table functions are wrapped in TABLE() instead, so that they can be read like a
        ' table.
        ExecuteFormats.Add("FUNCTION_SCALAR", "SELECT {0} ({1}) FROM SYSIBM.SYSDUMMY1;" & vbNewLine)
        ExecuteFormats.Add("FUNCTION_TABLE", "SELECT * FROM TABLE({0}({1}));" & vbNewLine)
        ' The _NET keys read back the entries added just above, so these two lines must stay after
        ' them.
        ExecuteFormats.Add("FUNCTION_SCALAR_NET", ExecuteFormats("FUNCTION_SCALAR"))
        ExecuteFormats.Add("FUNCTION_TABLE_NET", ExecuteFormats("FUNCTION_TABLE"))

        ScriptBatchTerminator = ";"

        ScriptPrintCommand = "echo"
        ' {0} takes the record count: 25 gives "echo Processed 25 total records" followed by a
        ' blank line.
        PrintTotalFormat = "echo Processed {0} total records" & vbNewLine & vbNewLine

        ' Builds one row shaped like SYSCAT.ROUTINEPARMS, with schema, routine, ordinal, parameter
        ' name and type name in {0} to {4}. 0 + NULL leaves LENGTH and SCALE as NULL, but with a
        ' numeric type.
        InformationSchemaObjectParameterFormatString = " '{0}' AS ROUTINESCHEMA, '{1}' AS ROUTINENAME, {2} AS ORDINAL, 'P' AS ROWTYPE, '{3}' AS PARMNAME, '{4}' AS TYPENAME, 0 + NULL AS LENGTH, 0 + NULL AS SCALE"

        ' The variant type is registered after the fixed catalogue.
        RegisterDataTypes()
        RegisterVariantDataType()

    End Sub

#End Region

#Region "Public functions"

    ''' <summary>
    ''' The script is built in order: an optional CREATE SCHEMA, a DROP TABLE when the table already
    ''' exists, then CREATE TABLE. Each step ends with an echo line and a blank line.
    ''' </summary>
    Public Overrides Function GenerateCreateTableSql(schema As String, name As String, isNewSchema As Boolean, isNewTable As Boolean, fields As System.Collections.Generic.IEnumerable(Of IDbCreateTableFieldInfo), seed As Integer) As String

        ' A null field list fails before anything is written.
        If fields Is Nothing Then Throw New ArgumentNullException("fields")

        Dim result As New StringBuilder

        Dim primaryKey As StringBuilder

        primaryKey = New StringBuilder

        If isNewSchema Then
            result.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE SCHEMA ""{0}"";", schema))
            result.AppendLine(String.Format(CultureInfo.InvariantCulture, "echo Schema {0} has been created", schema))
            result.AppendLine()
        End If

        ' isNewTable False means the table already exists, so the DROP is placed ahead of the
        ' CREATE in the same script.
        If Not isNewTable Then
            result.AppendLine(String.Format(CultureInfo.InvariantCulture, "DROP TABLE ""{0}"".""{1}"";", schema, name))
            result.AppendLine(String.Format(CultureInfo.InvariantCulture, "echo Table {0}.{1} has been dropped", schema, name))
            result.AppendLine()
        End If

        result.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE TABLE ""{0}"".""{1}"" (", schema, name))

        For Each fieldItem As IDbCreateTableFieldInfo In fields
            With fieldItem
                ' Fields with a null or empty name are skipped completely, including from the key
                ' list.
                If Not String.IsNullOrEmpty(.FieldName) Then
                    ' Identity takes precedence over the other branches. With seed 100 the column
                    ' starts at 100 and steps by 1. A field that is both identity and key still
                    ' joins the key list below, because that check is separate.
                    If .IsIdentity Then
                        result.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL GENERATED BY DEFAULT AS IDENTITY (START WITH {2}, INCREMENT BY 1),", .FieldName, .DataType, seed))
                    ' Row-guid and key columns are made NOT NULL. Every other column is left
                    ' nullable.
                    ElseIf .IsRowGuidCol Then
                        result.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))
                    ElseIf .IsPrimaryKey Then
                        result.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1} NOT NULL,", .FieldName, .DataType))
                    Else
                        result.AppendLine(String.Format(CultureInfo.InvariantCulture, "    ""{0}"" {1},", .FieldName, .DataType))
                    End If

                    ' Key columns ID and then Code build the text "ID", "Code", each name quoted.
                    If .IsPrimaryKey Then
                        If primaryKey.Length > 0 Then primaryKey.Append(", ")
                        primaryKey.Append(String.Format(CultureInfo.InvariantCulture, """{0}""", .FieldName))
                    End If
                End If
            End With
        Next

        ' Every column line ends with a comma, so this constraint line is what closes the column
        ' list. Key columns appear here in the order the fields were enumerated. With no key
        ' column, the comma of the last column line is taken off instead.
        If primaryKey.Length > 0 Then
            ' The constraint name uses only the table name, so tables called T in two schemas both
            ' get the name PK_T.
            result.AppendLine(String.Format(CultureInfo.InvariantCulture, " CONSTRAINT ""PK_{0}"" PRIMARY KEY ({1})", name, primaryKey.ToString))
        Else
            RemoveLastComma(result)
        End If
        result.AppendLine(");")
        result.AppendLine()
        result.AppendLine(String.Format(CultureInfo.InvariantCulture, "echo Table {0}.{1} has been created", schema, name))
        result.AppendLine()

        Return result.ToString

    End Function

#End Region

#Region "Register data types"

    Protected Sub RegisterDataTypes()

        ' Registered type names are kept in uppercase.
        DataTypes.IsDataTypeInUppercase = True
        ' Set before the AddDataType calls below, because each call passes the value it holds at
        ' that moment.
        ColumnNameFormat = """{0}"""

        'NOTE:
        '- --- --- --- --- - --- --- --- --- --- --- --- - --- --- --- --- --- --- --- --- --- --- --- --- - --- --- --- --- --- --- --- --- --- --- --- ---
        '- #  Name           -  Type                    -  DbType                  -  DataTypeFormat  -  ColumnNameFormat (optional)  -  LiteralUsed  -  CodeLiteralFormat  -  ExcelNumberFormat (optional)
        '- --- --- --- --- - --- --- --- --- --- --- --- - --- --- --- --- --- --- --- --- --- --- --- --- - --- --- --- --- --- --- --- --- --- --- --- ---

        '- 1  Int             - DbExcelType.IntegerType  - DbType.Int32             - {0}              -  ColumnNameFormat            -  True         - {0}                - G
        DataTypes.AddDataType("INTEGER", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("TINYINT", DbExcelType.IntegerType, DbType.Byte, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("SMALLINT", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("BIGINT", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("BOOLEAN", DbExcelType.BooleanType, DbType.Byte, "{0}", ColumnNameFormat, True, "{0}", Nothing)

        '- 2  Float           - DbExcelType.DoubleType   - DbType.Double            - {0}              -  ColumnNameFormat            -  True         - {0}                - G
        DataTypes.AddDataType("DOUBLE", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, "{0}", "G")

        '- 3  Numeric         - DbExcelType.DoubleType   - DbType.Decimal           - {0}({2},{3})     -  ColumnNameFormat            -  True         - {0}                - G
        DataTypes.AddDataType("DECIMAL", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("DECFLOAT", DbExcelType.DoubleType, DbType.Decimal, "{0}({2})", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("REAL", DbExcelType.DoubleType, DbType.Single, "{0}", ColumnNameFormat, True, "{0}", "G")

        '- 4  String          - DbExcelType.StringType   - DbType.String            - {0}({1})         -  ColumnNameFormat            -  True         - '{0}'              - Nothing
        DataTypes.AddDataType("VARCHAR", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        DataTypes.AddDataType("CHARACTER", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, True, "'{0}'", Nothing)
        DataTypes.AddDataType("VARGRAPHIC", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, False, "'{0}'", Nothing)
        DataTypes.AddDataType("GRAPHIC", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", ColumnNameFormat, False, "'{0}'", Nothing)

        ' The last two arguments are a 32767 limit and a select expression. It returns '<...>' in
        ' place of any value longer than 32767 octets, and the column keeps its quoted name.
        ' DBCLOB counts UTF-16 code units instead of octets.
        DataTypes.AddDataType("CLOB", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, False, "'{0}'", Nothing, 32767, "CASE WHEN CHARACTER_LENGTH(""{0}"", OCTETS) > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""")
        DataTypes.AddDataType("DBCLOB", DbExcelType.StringType, DbType.String, "{0}({1})", ColumnNameFormat, False, "'{0}'", Nothing, 32767, "CASE WHEN CHARACTER_LENGTH(""{0}"", CODEUNITS16) > 32767 THEN '<...>' ELSE ""{0}"" END AS ""{0}""")

        DataTypes.AddDataType("LONG VARCHAR", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, False, "'{0}'", Nothing)
        DataTypes.AddDataType("LONG VARGRAPHIC", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, False, "'{0}'", Nothing)

        '- 6  Date            - DbExcelType.DateType     - DbType.Date              - {0}              -  "1.0*MIDNIGHT_SECONDS(COLBIRT)/86400 AS COLBIRT" - True         - '{0}'              - yyyy-MM-dd
        DataTypes.AddDataType("TIME", DbExcelType.TimeType, DbType.Time, "{0}", "1.0*MIDNIGHT_SECONDS(""{0}"")/86400 AS ""{0}""", True, "'{0}'", "HH:mm:ss")
        DataTypes.AddDataType("DATE", DbExcelType.DateType, DbType.Date, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd")

        '- 7  Date-time       - DbExcelType.DateTimeType - DbType.DateTime          - {0}              -  ColumnNameFormat            -  True         - '{0}'              - yyyy-MM-dd HH:mm:ss
        DataTypes.AddDataType("TIMESTAMP", DbExcelType.DateTimeType, DbType.DateTime, "{0}({3})", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
        DataTypes.AddDataType("TIMESTAMP(0)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss")
        ' Precisions 1 to 7 are read back as text through VARCHAR_FORMAT with FF1 to FF7 digits.
        ' Precisions 1 to 3 map to DateTime with a millisecond format, and 4 to 7 map to DateTime2
        ' with a seven-digit format.
        DataTypes.AddDataType("TIMESTAMP(1)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF1') AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("TIMESTAMP(2)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF2') AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("TIMESTAMP(3)", DbExcelType.DateTimeType, DbType.DateTime, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF3') AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")
        DataTypes.AddDataType("TIMESTAMP(4)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF4') AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("TIMESTAMP(5)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF5') AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("TIMESTAMP(6)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF6') AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")
        DataTypes.AddDataType("TIMESTAMP(7)", DbExcelType.DateTimeType, DbType.DateTime2, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF7') AS ""{0}""", True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fffffff")

        'NOTE: not supported in Excel
        DataTypes.AddDataType("TIMESTAMP(8)", DbExcelType.StringType, DbType.DateTime2, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF8') AS ""{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("TIMESTAMP(9)", DbExcelType.StringType, DbType.DateTime2, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF9') AS ""{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("TIMESTAMP(10)", DbExcelType.StringType, DbType.DateTime2, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF10') AS ""{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("TIMESTAMP(11)", DbExcelType.StringType, DbType.DateTime2, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF11') AS ""{0}""", False, "'{0}'", Nothing)
        DataTypes.AddDataType("TIMESTAMP(12)", DbExcelType.StringType, DbType.DateTime2, "{0}", "VARCHAR_FORMAT(""{0}"", 'YYYY-MM-DD HH24:MI:SS.FF12') AS ""{0}""", False, "'{0}'", Nothing)

        ' XML and DATALINK are marked NotSupported, with no column or literal formats. BLOB maps
        ' to the image type and takes a length.
        DataTypes.AddDataType("XML", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)

        DataTypes.AddDataType("BLOB", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)

        DataTypes.AddDataType("DATALINK", DbExcelType.NotSupported, DbType.Object, "{0}", Nothing, False, Nothing, Nothing)

    End Sub

#End Region

End Class
