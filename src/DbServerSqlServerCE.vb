' Describes Microsoft SQL Server Compact to the shared DbServer machinery as a file-based database
' with no server or database name, an optional password and no user name. The constructor passes
' the server type to the base class, then sets identifier, parameter and script formats, then
' registers the data types. GenerateCreateTableSql builds a bracket-quoted CREATE TABLE script,
' optionally preceded by DROP TABLE. Both the row scripts and the table script use "-- print"
' comment lines.
Imports System.Text
Imports System.Globalization

Public Class DbServerSqlServerCE
    Inherits DbServer

    ''' <summary>
    ''' Order matters here: RegisterDataTypes runs after the property block and sets
    ''' ColumnNameFormat itself before any of its entries read it.
    ''' </summary>
    Friend Sub New()
        MyBase.New(DbServerType.SqlServerCE)

        'name
        Me.Name = "Microsoft SQL Server Compact"

        'set queries and provider
        Me._Queries = New DbServerQueriesSqlServerCE
        Me.DefaultProvider = "System.Data.SqlServerCe.4.0"

        Me.PortDelimiter = ""

        'server type properties
        Me.IsServerSupported = False
        ' A server name may be empty, and the server itself is not supported, because the
        ' connection target is a .sdf file picked through FileNameFilter.
        Me.IsServerEmptySupported = True

        'database type properties
        Me.IsDatabaseSupported = False
        Me.IsDatabaseDiscoverable = False
        Me.IsFileNameSupported = True

        'connection type properties
        Me.IsIntegratedSecuritySupported = False
        Me.IsIntegratedSecurityByDefault = False
        Me.IsUserNameSupported = False
        ' A password may be given but is optional, and there is no user name to go with it.
        Me.IsPasswordSupported = True
        Me.IsPasswordRequired = False

        'case properties
        Me.IsServerNameCaseSensitive = True

        'general properties
        Me.IsSqlDB = True
        Me.IsStoredProcedureSupported = False

        'schema properties
        Me.IsSchemaRequired = False
        Me.IsSchemaSupported = False

        'case properties
        Me.IsDatabaseObjectInUppercase = False
        Me.IsDatabaseObjectInLowercase = False
        Me.IsColumnNameInUppercase = False
        Me.IsColumnNameInLowercase = False

        'misc properties
        Me.IsHandlers2Supported = False

        'schema provider properties
        Me.InformationSchemaObjectParameters = Nothing

        'file name filter
        Me.FileNameFilter = "Microsoft SQL Server Compact Databases (*.sdf)|*.sdf|All files (*.*)|*.*"

        'patterns and formats
        Me.ObjectNameFormat = "[{0}]"
        Me.ParameterNameFormat = ""
        Me.CodeParameterFormat = "@{0}"
        ' Finds a parameter only when it has one delimiter character before and one after. In
        ' "WHERE a=@a;" the group captures @a, because "=" comes before it and ";" comes after.
        Me.SqlParameterPattern = "[ (,>+-/*<=](@\w+)[ ),+-/*;\r\n]"
        Me.ExecuteProcedureFormat = ""

        'scripting
        Me.ScriptBatchTerminator = ";"
        Me.ScriptPrintCommand = "-- print"
        ' Each row statement ends in ";" and is followed by its own GO line. A script of N rows
        ' therefore holds N batches.
        Me.InsertRowFormat = "INSERT INTO {0} ({1}) VALUES ({2});" & vbNewLine & "GO" & vbNewLine
        Me.UpdateRowFormat = "UPDATE {0} SET {1} WHERE {2};" & vbNewLine & "GO" & vbNewLine
        Me.DeleteRowFormat = "DELETE FROM {0} WHERE {1};" & vbNewLine & "GO" & vbNewLine
        Me.InsertIdentityOnFormat = "SET IDENTITY_INSERT {0} ON;" & vbNewLine & "GO" & vbNewLine
        Me.InsertIdentityOffFormat = "SET IDENTITY_INSERT {0} OFF;" & vbNewLine & "GO" & vbNewLine
        ' Written as a comment line. The "print" output only reaches the script text, not a server
        ' command.
        Me.PrintTotalFormat = "-- print Processed {0} total records" & vbNewLine
        ' Only {2}, the ordinal, is left unquoted so it stays numeric; the other four slots become
        ' string literals.
        Me.InformationSchemaObjectParameterFormatString = "'{0}' AS SPECIFIC_SCHEMA, '{1}' AS SPECIFIC_NAME, {2} AS ORDINAL_POSITION, '{3}' AS PARAMETER_NAME, '{4}' AS DATA_TYPE"

        'properties
        Me.IsCommandTimeoutSupported = False

        'register datatypes
        Me.RegisterDataTypes()

        Me.RegisterVariantDataType()
    End Sub
    ''' <summary>
    ''' Builds the script line by line. Each named field becomes one column line ending in a comma,
    ''' key columns are collected in pk, and then either a PRIMARY KEY constraint or the comma
    ''' removal closes the list.
    ''' </summary>
    Public Overrides Function GenerateCreateTableSql(ByVal schema As String, ByVal name As String, ByVal isNewSchema As Boolean, ByVal isNewTable As Boolean, ByVal fields As IEnumerable(Of IDbCreateTableFieldInfo), ByVal seed As Integer) As String
        ' A null list throws at once. An empty list still gets through and yields a table with no
        ' column lines.
        If fields Is Nothing Then Throw New ArgumentNullException("fields")

        Dim sql As StringBuilder = Nothing
        Dim pk As StringBuilder = Nothing

        sql = New StringBuilder
        pk = New StringBuilder

        ' When the table already exists, the script drops it first, so any data in it is lost when
        ' the script runs.
        If Not isNewTable Then
            sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "DROP TABLE [{0}];", name))
            sql.AppendLine()

            sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Table [{0}] has been dropped;", name))
            sql.AppendLine()
        End If

        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "CREATE TABLE [{0}](", name))

        For Each f As IDbCreateTableFieldInfo In fields
            With f
                ' Fields with a null or empty name are skipped entirely, including from the key
                ' list.
                If Not String.IsNullOrEmpty(.FieldName) Then

                    ' The checks are ordered: identity wins over ROWGUIDCOL, which wins over
                    ' primary key, and all three are NOT NULL. For example, with seed 100, a field
                    ' "a]b" of type int becomes "[a]]b] int IDENTITY(100,1) NOT NULL,".
                    If .IsIdentity Then
                        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "    [{0}] {1} IDENTITY({2},1) NOT NULL,", .FieldName.Replace("]", "]]"), .DataType, seed))

                    ElseIf .IsRowGuidCol Then
                        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "    [{0}] {1} ROWGUIDCOL NOT NULL,", .FieldName.Replace("]", "]]"), .DataType))

                    ElseIf .IsPrimaryKey Then
                        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "    [{0}] {1} NOT NULL,", .FieldName.Replace("]", "]]"), .DataType))
                    Else
                        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "    [{0}] {1} NULL,", .FieldName.Replace("]", "]]"), .DataType))
                    End If

                    ' Checked separately from the branch above, so an identity or ROWGUIDCOL
                    ' column that is also a key still joins the constraint.
                    If .IsPrimaryKey Then

                        ' Separators go only between key columns. For Id and Code, pk holds "
                        ' [Id]," then a newline, then "    [Code]".
                        If pk.Length > 0 Then
                            pk.AppendLine(",")
                        End If

                        pk.Append(String.Format(CultureInfo.InvariantCulture, "    [{0}]", .FieldName.Replace("]", "]]")))

                    End If
                End If
            End With
        Next

        ' The constraint name is PK_ plus the table name, so table Orders gets PK_Orders. With no
        ' key column, the comma of the last column line is taken off instead.
        If pk.Length > 0 Then
            ' The trailing comma of the last column line is what separates this constraint from
            ' the columns.
            sql.AppendLine(String.Format(CultureInfo.InvariantCulture, " CONSTRAINT [PK_{0}] PRIMARY KEY", name))
            sql.AppendLine(" (")

            sql.AppendLine(pk.ToString)

            sql.AppendLine(" )")
        Else
            RemoveLastComma(sql)
        End If
        sql.AppendLine(");")
        sql.AppendLine()
        sql.AppendLine(String.Format(CultureInfo.InvariantCulture, "-- print Table [{0}] has been created;", name))

        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Each entry pairs a type name with an Excel category and a DbType, a declaration format ({1}
    ''' length; {2},{3} precision and scale for numeric), a column select expression, a flag, a
    ''' literal format and a .NET format string.
    ''' </summary>
    Protected Sub RegisterDataTypes()
        'datatypes
        Me.DataTypes.IsDataTypeInLowercase = True

        'column name
        Me.ColumnNameFormat = "[{0}]"

        'datatypes that are supported in Excel
        Me.DataTypes.AddDataType("int", DbExcelType.IntegerType, DbType.Int32, "{0}", Me.ColumnNameFormat, True, "{0}", "G")
        Me.DataTypes.AddDataType("tinyint", DbExcelType.IntegerType, DbType.Byte, "{0}", Me.ColumnNameFormat, True, "{0}", "G")
        Me.DataTypes.AddDataType("smallint", DbExcelType.IntegerType, DbType.Int16, "{0}", Me.ColumnNameFormat, True, "{0}", "G")
        Me.DataTypes.AddDataType("bigint", DbExcelType.IntegerType, DbType.Int64, "{0}", Me.ColumnNameFormat, True, "{0}", "G")

        Me.DataTypes.AddDataType("bit", DbExcelType.BooleanType, DbType.Boolean, "{0}", Me.ColumnNameFormat, True, "{0}", Nothing)

        Me.DataTypes.AddDataType("float", DbExcelType.DoubleType, DbType.Double, "{0}", Me.ColumnNameFormat, True, "{0}", "G")
        Me.DataTypes.AddDataType("numeric", DbExcelType.DoubleType, DbType.Decimal, "{0}({2},{3})", Me.ColumnNameFormat, True, "{0}", "G")
        Me.DataTypes.AddDataType("real", DbExcelType.DoubleType, DbType.Single, "{0}", Me.ColumnNameFormat, True, "{0}", "G")
        Me.DataTypes.AddDataType("money", DbExcelType.DoubleType, DbType.Currency, "{0}", Me.ColumnNameFormat, True, "{0}", "G")

        ' The format "yyyy-MM-dd HH:mm:ss.fff" keeps milliseconds, and the value is wrapped in
        ' single quotes.
        Me.DataTypes.AddDataType("datetime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", Me.ColumnNameFormat, True, "'{0}'", "yyyy-MM-dd HH:mm:ss.fff")

        Me.DataTypes.AddDataType("nvarchar", DbExcelType.StringType, DbType.String, "{0}({1})", Me.ColumnNameFormat, True, "N'{0}'", Nothing)
        Me.DataTypes.AddDataType("nchar", DbExcelType.StringType, DbType.StringFixedLength, "{0}({1})", Me.ColumnNameFormat, True, "N'{0}'", Nothing)
        ' Values longer than 65534 bytes are read back as the text '<...>' instead of their
        ' content.
        Me.DataTypes.AddDataType("ntext", DbExcelType.StringType, DbType.String, "{0}", "CASE WHEN DATALENGTH([{0}]) > 65534 THEN '<...>' ELSE [{0}] END AS [{0}]", False, "N'{0}'", Nothing)

        ' Read as text through an NVARCHAR(255) cast, and written as a quoted literal.
        Me.DataTypes.AddDataType("uniqueidentifier", DbExcelType.GuidType, DbType.Guid, "{0}", "CAST([{0}] AS NVARCHAR(255)) AS [{0}]", False, "'{0}'", Nothing)

        'NOT SUPPORTED
        Me.DataTypes.AddDataType("timestamp", DbExcelType.NotSupported, DbType.Binary, "{0}", "CAST({0} AS BIGINT) AS [{0}]", False, Nothing, Nothing)
        Me.DataTypes.AddDataType("rowversion", DbExcelType.NotSupported, DbType.Binary, "{0}", "CAST({0} AS BIGINT) AS [{0}]", False, Nothing, Nothing)

        ' Binary types have neither a select expression nor a literal format. Only varbinary and
        ' image carry the Excel image category.
        Me.DataTypes.AddDataType("binary", DbExcelType.NotSupported, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)

        Me.DataTypes.AddDataType("varbinary", DbExcelType.ImageType, DbType.Binary, "{0}({1})", Nothing, False, Nothing, Nothing)
        Me.DataTypes.AddDataType("image", DbExcelType.ImageType, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)
    End Sub
End Class
