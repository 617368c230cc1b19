' Maps database column type names and spreadsheet value categories (DbExcelType) to
' DbDataTypeProperties, then uses them to turn spreadsheet values into SQL literal text for the
' server held in Server. AddDataType fills two lookups: one by type name, case-insensitive, and
' one by DbExcelType that keeps the first type registered for each category. The
' GetDataTypeProperties overloads resolve a name, a name with length, precision and scale, or a
' value category, and the Shared overload adds provider-specific select expressions.
' ExcelValueToSqlValue formats a value by the resolved type and falls back to
' ExcelValueToSqlValueByType, which picks properties from the value's own category.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports Microsoft.VisualBasic

Public Class DbDataTypes
    ''' <summary>
    ''' Its ServerType chooses the per-database branches for GUID types, string literal splitting
    ''' and escaping, and null handling; set once by the constructor.
    ''' </summary>
    Private Server As DbServer
    Friend Sub New(ByVal server As DbServer)
        Me.Server = server
    End Sub

    ''' <summary>
    ''' When set, AddDataType upper-cases each registered name. It is checked before
    ''' IsDataTypeInLowercase, so if both are true upper case wins. Only names registered after the
    ''' flag is set are affected.
    ''' </summary>
    Friend Property IsDataTypeInUppercase As Boolean = False
    Friend Property IsDataTypeInLowercase As Boolean = False

    ''' <summary>
    ''' Keyed by value category and holding the first DbDataTypeProperties registered for each
    ''' DbExcelType, so registration order decides the default type used when only a value's
    ''' category is known.
    ''' </summary>
    Private ValueDataTypeDictionary As Dictionary(Of DbExcelType, DbDataTypeProperties) = New Dictionary(Of DbExcelType, DbDataTypeProperties)()
    ''' <summary>
    ''' Uses OrdinalIgnoreCase, so "VARCHAR" and "varchar" find the same entry; registering the same
    ''' name again replaces the earlier entry.
    ''' </summary>
    Private _DataTypeDictionary As Dictionary(Of String, DbDataTypeProperties) = New Dictionary(Of String, DbDataTypeProperties)(StringComparer.OrdinalIgnoreCase)

    Friend ReadOnly Property DataTypeDictionary() As Dictionary(Of String, DbDataTypeProperties)
        Get
            Return _DataTypeDictionary
        End Get
    End Property

    Friend Sub AddDataType(ByVal dataType As String, ByVal excelType As DbExcelType, ByVal dbType As DbType, ByVal dataTypeNameFormat As String, ByVal selectFieldFormat As String, ByVal isWhereSuitable As Boolean, ByVal sqlValueFormat As String, ByVal toStringFormat As String)
        ' Registers a type with no length-dependent select format: a maxSelectLength of 0 means
        ' the length override in GetDataTypeProperties never applies.
        AddDataType(dataType, excelType, dbType, dataTypeNameFormat, selectFieldFormat, isWhereSuitable, sqlValueFormat, toStringFormat, 0, Nothing)
    End Sub

    Friend Sub AddDataType(ByVal dataType As String, ByVal excelType As DbExcelType, ByVal dbType As DbType, ByVal dataTypeNameFormat As String, ByVal selectFieldFormat As String, ByVal isWhereSuitable As Boolean, ByVal sqlValueFormat As String, ByVal toStringFormat As String, ByVal maxSelectLength As Integer, ByVal maxSelectFieldFormat As String)
        ' Case is normalised first so that the stored properties and the dictionary key carry the
        ' same spelling.
        If IsDataTypeInUppercase Then
            dataType = dataType.ToUpperInvariant()
        ElseIf IsDataTypeInLowercase Then
            dataType = dataType.ToLowerInvariant()
        End If

        Dim dataTypeProperties As New DbDataTypeProperties(dataType, excelType, dbType, dataTypeNameFormat, selectFieldFormat, isWhereSuitable, sqlValueFormat, toStringFormat, maxSelectLength, maxSelectFieldFormat)
        DataTypeDictionary(dataType) = dataTypeProperties

        ' The first registration wins, so later types of the same category do not replace the
        ' default returned by GetDataTypeProperties(DbExcelType).
        If Not ValueDataTypeDictionary.ContainsKey(excelType) Then
            ValueDataTypeDictionary(excelType) = dataTypeProperties
        End If
    End Sub

    ''' <summary>
    ''' Resolves a type name plus optional length, precision and scale given as strings. A null or
    ''' empty name is looked up as "variant". An unregistered name yields new properties with
    ''' Unknown category, DbType.Object and a plain "{0}" name format, so an unknown name still
    ''' returns an object.
    ''' </summary>
    Public Function GetDataTypeProperties(ByVal dataType As String, ByVal maxLength As String, ByVal precision As String, ByVal scale As String) As DbDataTypeProperties
        If String.IsNullOrEmpty(dataType) Then
            dataType = "variant"
        End If

        Dim dataTypeProperties As DbDataTypeProperties = Nothing
        If Not _DataTypeDictionary.TryGetValue(dataType, dataTypeProperties) Then
            Return New DbDataTypeProperties(dataType, DbExcelType.Unknown, DbType.Object, "{0}", Nothing, False, Nothing, Nothing, -1, Nothing)
        End If

        ' FormatDataType applies the size arguments to the name format. If the result differs from
        ' the name and is registered under its own key, that more specific entry is used instead.
        Dim formattedDataType As String = dataTypeProperties.FormatDataType(maxLength, precision, scale)
        If Not String.Equals(dataType, formattedDataType, StringComparison.OrdinalIgnoreCase) Then
            Dim updatedDataTypeProperties As DbDataTypeProperties = Nothing
            If _DataTypeDictionary.TryGetValue(formattedDataType, updatedDataTypeProperties) Then
                dataTypeProperties = updatedDataTypeProperties
            End If
        End If

        Dim lengthValue As Integer
        ' When the type has a positive MaxSelectLength and maxLength parses to a larger integer,
        ' SelectFieldFormat is swapped for MaxSelectFieldFormat. With MaxSelectLength 4000,
        ' maxLength "8000" switches formats, while "100" or a non-numeric string keeps the normal
        ' one.
        If dataTypeProperties.MaxSelectLength > 0 AndAlso Integer.TryParse(maxLength, lengthValue) AndAlso lengthValue > dataTypeProperties.MaxSelectLength Then
            ' The change is made on the object Clone returns rather than on the dictionary entry
            ' directly.
            dataTypeProperties = dataTypeProperties.Clone()
            dataTypeProperties.SelectFieldFormat = dataTypeProperties.MaxSelectFieldFormat
        End If

        Return dataTypeProperties
    End Function

    ''' <summary>
    ''' Name-only lookup in which null or empty gives Nothing, unlike the four-argument overload. A
    ''' name with parentheses such as "varchar(50)" falls back to the trimmed part before the first
    ''' '(', "varchar"; a '(' at index 0 skips that fallback. Unmatched names get Unknown/Object
    ''' properties carrying the given name.
    ''' </summary>
    Public Function GetDataTypeProperties(ByVal dataType As String) As DbDataTypeProperties
        If String.IsNullOrEmpty(dataType) Then
            Return Nothing
        End If

        Dim dataTypeProperties As DbDataTypeProperties = Nothing
        If _DataTypeDictionary.TryGetValue(dataType, dataTypeProperties) Then
            Return dataTypeProperties
        End If

        If dataType.IndexOf("("c) > 0 AndAlso _DataTypeDictionary.TryGetValue(dataType.Substring(0, dataType.IndexOf("("c)).Trim(), dataTypeProperties) Then
            Return dataTypeProperties
        End If

        Return New DbDataTypeProperties(dataType, DbExcelType.Unknown, DbType.Object, "{0}", Nothing, False, Nothing, Nothing, -1, Nothing)
    End Function

    ''' <summary>
    ''' Returns the first type registered for the category, else fallbacks. Date, time and offset
    ''' categories reuse the DateTimeType entry when their own is missing.
    ''' </summary>
    Public Function GetDataTypeProperties(ByVal valueType As DbExcelType) As DbDataTypeProperties
        Dim dataTypeProperties As DbDataTypeProperties = Nothing
        If ValueDataTypeDictionary.TryGetValue(valueType, dataTypeProperties) Then
            Return dataTypeProperties
        End If

        Select Case valueType
            Case DbExcelType.DateTimeType, DbExcelType.DateType, DbExcelType.TimeType, DbExcelType.DateTimeOffsetType
                If ValueDataTypeDictionary.TryGetValue(DbExcelType.DateTimeType, dataTypeProperties) Then
                    Return dataTypeProperties
                End If
            ' A GUID category with no registered entry maps to a fixed-length type on Oracle, DB2
            ' and MySql, resolved through the four-argument overload. Other servers reach the
            ' final return.
            Case DbExcelType.GuidType
                Select Case Server.ServerType
                    Case DbServerType.Oracle
                        Return GetDataTypeProperties("RAW", "16", Nothing, Nothing)
                    Case DbServerType.DB2
                        Return GetDataTypeProperties("CHARACTER", "36", Nothing, Nothing)
                    Case DbServerType.MySql
                        Return GetDataTypeProperties("CHAR", "36", Nothing, Nothing)
                End Select
        End Select

        ' Reached when no entry or fallback matched; it returns Unknown/Object properties with an
        ' empty name instead of Nothing.
        If dataTypeProperties Is Nothing Then
            Return New DbDataTypeProperties("", DbExcelType.Unknown, DbType.Object, "{0}", Nothing, False, Nothing, Nothing, -1, Nothing)
        Else
            Return dataTypeProperties
        End If
    End Function

    ''' <summary>
    ''' Resolves through provider.Server.DataTypes, then adjusts the result for specific providers.
    ''' A null provider gives Nothing, and a null or empty dataType returns the base result (the
    ''' "variant" lookup) unchanged.
    ''' </summary>
    Public Shared Function GetDataTypeProperties(ByVal provider As DbProvider, ByVal dataType As String, ByVal maxLength As String, ByVal precision As String, ByVal scale As String) As DbDataTypeProperties
        If provider Is Nothing Then
            Return Nothing
        End If

        Dim dataTypeProperties As DbDataTypeProperties = provider.Server.DataTypes.GetDataTypeProperties(dataType, maxLength, precision, scale)
        If String.IsNullOrEmpty(dataType) Then
            Return dataTypeProperties
        End If

        Select Case provider.ProviderType
            ' For the SqlServerOdbc10/11 providers, varchar(max), nvarchar(max) and xml columns
            ' are selected through a CASE that yields the text '<...>' when LEN exceeds 32767 and
            ' otherwise casts to TEXT or NTEXT. Before measuring and converting, xml is cast to
            ' NVARCHAR(MAX).
            Case DbProviderType.SqlServerOdbc10, DbProviderType.SqlServerOdbc11
                If dataTypeProperties.DataTypeNameFormat = "varchar(max)" Then
                    dataTypeProperties = dataTypeProperties.Clone()
                    dataTypeProperties.SelectFieldFormat = "CASE WHEN LEN([{0}]) > 32767 THEN '<...>' ELSE CAST([{0}] AS TEXT) END AS [{0}]"
                ElseIf dataTypeProperties.DataTypeNameFormat = "nvarchar(max)" Then
                    dataTypeProperties = dataTypeProperties.Clone()
                    dataTypeProperties.SelectFieldFormat = "CASE WHEN LEN([{0}]) > 32767 THEN '<...>' ELSE CAST([{0}] AS NTEXT) END AS [{0}]"
                ElseIf dataTypeProperties.DataType = "xml" Then
                    dataTypeProperties = dataTypeProperties.Clone()
                    dataTypeProperties.SelectFieldFormat = "CASE WHEN LEN(CAST([{0}] AS NVARCHAR(MAX))) > 32767 THEN '<...>' ELSE CAST(CAST([{0}] AS NVARCHAR(MAX)) AS NTEXT) END AS [{0}]"
                End If
            Case DbProviderType.DB2OleDbMS
                Dim lengthValue As Integer
                Dim codeUnitLength As Integer

                ' The name is upper-cased for this match, so "decimal" and "DECIMAL" take the same
                ' branch. DECIMAL is selected as DECFLOAT(16), and every listed character and
                ' graphic type has ExcelType set to NotSupported.
                Select Case dataType.ToUpperInvariant()
                    Case "DECIMAL"
                        dataTypeProperties = dataTypeProperties.Clone()
                        dataTypeProperties.SelectFieldFormat = "CAST(""{0}"" AS DECFLOAT(16)) AS ""{0}"""
                        'http://pic.dhe.ibm.com/infocenter/db2luw/v10r5/index.jsp?topic=%2Fcom.ibm.db2.luw.apdv.java.doc%2Fsrc%2Ftpc%2Fimjcc_r0052342.html
                        'http://pic.dhe.ibm.com/infocenter/db2luw/v10r5/index.jsp?topic=%2Fcom.ibm.db2.luw.sql.rtn.doc%2Fdoc%2Fr0008550.html
                    Case "CHARACTER", "VARCHAR", "GRAPHIC", "VARGRAPHIC"
                        dataTypeProperties = dataTypeProperties.Clone()
                        dataTypeProperties.ExcelType = DbExcelType.NotSupported
                    Case "CLOB"
                        dataTypeProperties = dataTypeProperties.Clone()
                        dataTypeProperties.ExcelType = DbExcelType.NotSupported
                        ' A parsed length from 1 to 32671 casts straight to VARCHAR of that
                        ' length; maxLength "1000" gives CAST("col" AS VARCHAR(1000)). A missing,
                        ' zero or larger length uses a CASE that returns '<...>' above 32672
                        ' octets and otherwise casts to VARCHAR(32672). The original maxLength
                        ' string is inserted, not the parsed number.
                        If Integer.TryParse(maxLength, lengthValue) AndAlso lengthValue > 0 AndAlso lengthValue < 32672 Then
                            dataTypeProperties.SelectFieldFormat = "CAST(""{0}"" AS VARCHAR(" & maxLength & ")) AS ""{0}"""
                        Else
                            dataTypeProperties.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", OCTETS) > 32672 THEN '<...>' ELSE CAST(""{0}"" AS VARCHAR(32672)) END AS ""{0}"""
                        End If
                    Case "DBCLOB"
                        dataTypeProperties = dataTypeProperties.Clone()
                        dataTypeProperties.ExcelType = DbExcelType.NotSupported
                        ' DBCLOB follows the same pattern with VARGRAPHIC, measured in CODEUNITS16
                        ' against 16336.
                        If Integer.TryParse(maxLength, codeUnitLength) AndAlso codeUnitLength > 0 AndAlso codeUnitLength < 16336 Then
                            dataTypeProperties.SelectFieldFormat = "CAST(""{0}"" AS VARGRAPHIC(" & maxLength & ")) AS ""{0}"""
                        Else
                            dataTypeProperties.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", CODEUNITS16) > 16336 THEN '<...>' ELSE CAST(""{0}"" AS VARGRAPHIC(16336)) END AS ""{0}"""
                        End If
                    Case "LONG VARCHAR"
                        dataTypeProperties = dataTypeProperties.Clone()
                        dataTypeProperties.ExcelType = DbExcelType.NotSupported
                        dataTypeProperties.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", OCTETS) > 32672 THEN '<...>' ELSE CAST(""{0}"" AS VARCHAR(32672)) END AS ""{0}"""
                    Case "LONG VARGRAPHIC"
                        dataTypeProperties = dataTypeProperties.Clone()
                        dataTypeProperties.ExcelType = DbExcelType.NotSupported
                        dataTypeProperties.SelectFieldFormat = "CASE WHEN CHARACTER_LENGTH(""{0}"", CODEUNITS16) > 16336 THEN '<...>' ELSE CAST(""{0}"" AS VARGRAPHIC(16336)) END AS ""{0}"""
                End Select
        End Select

        Return dataTypeProperties
    End Function

    ''' <summary>
    ''' Tells whether a column type, given as a name and a length string, counts as a GUID column on
    ''' this server: uniqueidentifier on SqlServer and SqlServerCE, RAW "16" or CHAR "36" on Oracle,
    ''' CHARACTER "36" on DB2, and CHAR "36" on MySql and NuoDB. Any other server gives False.
    ''' Lengths are compared as exact strings, so "036" does not match.
    ''' </summary>
    Public Function IsGuidSuitable(ByVal dataType As String, ByVal maxLength As String) As Boolean
        Select Case Server.ServerType
            Case DbServerType.SqlServer, DbServerType.SqlServerCE
                Return String.Equals(dataType, "uniqueidentifier", StringComparison.OrdinalIgnoreCase)
            Case DbServerType.Oracle
                If Not (String.Equals(dataType, "RAW", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "16") AndAlso Not (String.Equals(dataType, "CHAR", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36") Then
                    Return False
                End If

                Return True
            Case DbServerType.DB2
                If Not (String.Equals(dataType, "CHARACTER", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36") Then
                    Return False
                End If

                Return True
            Case DbServerType.MySql
                If Not (String.Equals(dataType, "CHAR", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36") Then
                    Return False
                End If

                Return True
            Case DbServerType.NuoDB
                If Not (String.Equals(dataType, "CHAR", StringComparison.OrdinalIgnoreCase) AndAlso maxLength = "36") Then
                    Return False
                End If

                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function ExcelValueToSqlValue(ByVal excelValue As Object, ByVal dataTypeProperties As DbDataTypeProperties, ByVal isNullable As Boolean) As String
        Return ExcelValueToSqlValue(excelValue, dataTypeProperties, isNullable, False)
    End Function

    ''' <summary>
    ''' Strips the leading apostrophe that marks text. With one quote in total, "'123" becomes
    ''' "123". With exactly two quotes at both ends, "'abc'" is kept whole. Otherwise a value
    ''' starting with two quotes loses the first, so "''x'" becomes "'x'"; other quoted values are
    ''' returned unchanged.
    ''' </summary>
    Friend Shared Function GetExcelString(ByVal excelValue As String) As String
        If String.IsNullOrEmpty(excelValue) Then
            Return excelValue
        End If

        If excelValue.StartsWith("'", StringComparison.Ordinal) Then
            Dim quoteCharCount As Integer = excelValue.Length - excelValue.Replace("'", "").Length
            If quoteCharCount = 1 Then
                Return excelValue.Substring(1)
            ElseIf quoteCharCount = 2 AndAlso excelValue.EndsWith("'", StringComparison.Ordinal) Then
                Return excelValue
            ElseIf excelValue.StartsWith("''", StringComparison.Ordinal) Then
                Return excelValue.Substring(1)
            End If
        End If

        Return excelValue
    End Function

    ''' <summary>
    ''' Null and empty-string inputs are handled first; other values are parsed according to
    ''' ExcelType. If no case returns, or one of the caught cast, format, overflow or range
    ''' exceptions occurs, strong=True raises InvalidCastException, while strong=False retries by
    ''' the value's own category through ExcelValueToSqlValueByType.
    ''' </summary>
    Public Function ExcelValueToSqlValue(ByVal excelValue As Object, ByVal dataTypeProperties As DbDataTypeProperties, ByVal isNullable As Boolean, ByVal strong As Boolean) As String
        If dataTypeProperties Is Nothing Then
            Throw New ArgumentNullException("dataTypeProperties")
        End If

        If excelValue Is Nothing Then
            ' A missing value for a non-nullable string column becomes an empty string literal
            ' through SqlValueFormat; every other missing value becomes NULL.
            If Not isNullable AndAlso dataTypeProperties.ExcelType = DbExcelType.StringType Then
                Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, "")
            End If

            ' On SqlServerCE a null float is written as a typed CAST(NULL AS float) rather than
            ' bare NULL.
            If Server.ServerType = DbServerType.SqlServerCE Then
                Select Case dataTypeProperties.DataType.ToLowerInvariant()
                    Case "float"
                        Return "CAST(NULL AS float)"
                End Select
            End If

            Return "NULL"
        End If

        If TypeOf excelValue Is String Then
            ' Strings first lose the text-marker apostrophe. An empty result becomes the empty
            ' literal for string columns, whatever isNullable is, and NULL for other columns, with
            ' the same SqlServerCE float case.
            excelValue = GetExcelString(CStr(excelValue))
            If String.IsNullOrEmpty(CStr(excelValue)) Then
                If dataTypeProperties.ExcelType = DbExcelType.StringType Then
                    Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, "")
                End If

                If Server.ServerType = DbServerType.SqlServerCE Then
                    Select Case dataTypeProperties.DataType.ToLowerInvariant()
                        Case "float"
                            Return "CAST(NULL AS float)"
                    End Select
                End If

                Return "NULL"
            End If
        End If

        Try
            Select Case dataTypeProperties.ExcelType
                Case DbExcelType.IntegerType
                    Dim integerValue As Long
                    ' A parsed integer is written in invariant "G" form. Failing that, TRUE/YES/Y
                    ' and FALSE/NO/N in any case become 1 and 0, and a "code - label" string uses
                    ' the number before the first " - ", so "42 - Answer" gives 42. Anything else
                    ' leaves the Select and reaches the fallback after the Try.
                    If DbSqlHelper.TryParseInteger(excelValue, integerValue) Then
                        Return integerValue.ToString("G", CultureInfo.InvariantCulture)
                    ElseIf TypeOf excelValue Is String Then
                        Dim stringValue As String = CStr(excelValue)

                        Select Case stringValue.ToUpperInvariant()
                            Case "TRUE", "YES", "Y"
                                Return "1"
                            Case "FALSE", "NO", "N"
                                Return "0"
                        End Select

                        Dim dashIndex As Integer = stringValue.IndexOf(" - ", StringComparison.Ordinal)
                        If dashIndex > 0 Then
                            Dim stringLeftPart As String = stringValue.Substring(0, dashIndex)
                            If DbSqlHelper.TryParseInteger(stringLeftPart, integerValue) Then
                                Return integerValue.ToString("G", CultureInfo.InvariantCulture)
                            End If
                        End If
                    End If
                Case DbExcelType.DoubleType
                    Dim doubleValue As Double
                    ' A trailing % is divided out, so "12.5%" gives 0.125; the length check
                    ' excludes a lone "%".
                    If DbSqlHelper.TryParseDouble(excelValue, doubleValue) Then
                        Return doubleValue.ToString("G", CultureInfo.InvariantCulture)
                    ElseIf TypeOf excelValue Is String Then
                        Dim stringValue As String = CStr(excelValue)
                        If stringValue.Length > 1 AndAlso stringValue.EndsWith("%", StringComparison.Ordinal) AndAlso DbSqlHelper.TryParseDouble(stringValue.Substring(0, stringValue.Length - 1), doubleValue) Then
                            Return (doubleValue / 100).ToString("G", CultureInfo.InvariantCulture)
                        End If
                    End If
                Case DbExcelType.StringType
                    ' A Guid value is turned into its text form before quoting.
                    If TypeOf excelValue Is Guid Then
                        excelValue = DirectCast(excelValue, Guid).ToString()
                    End If

                    Select Case Server.ServerType
                        Case DbServerType.Oracle, DbServerType.DB2
                            ' The quote-doubled text is split into pieces of at most 4000 (Oracle)
                            ' or 16336 (DB2) characters, each formatted with SqlValueFormat and
                            ' joined with ||. On Oracle, a 9000-character value without quotes
                            ' gives pieces of 4000, 4000 and 1000.
                            Dim maxLength As Integer = If(Server.ServerType = DbServerType.Oracle, 4000, 16336)
                            Dim stringValue As String = CStr(excelValue).Replace("'", "''")
                            Dim builder As StringBuilder = New StringBuilder()
                            Dim length As Integer

                            Dim i As Integer = 0
                            Do While i < stringValue.Length
                                length = stringValue.Length - i
                                If length > maxLength Then length = maxLength
                                ' A cut falling between CR and LF moves back one character so the
                                ' pair stays in one piece.
                                If i + length < stringValue.Length AndAlso stringValue.Substring(i + length, 1) = vbLf AndAlso stringValue.Substring(i + length - 1, 1) = vbCr Then length -= 1
                                ' Shortens it by one when the cut would split a doubled quote,
                                ' that is, after an odd run of quotes.
                                If i + length < stringValue.Length AndAlso (i + length - stringValue.Substring(0, i + length).TrimEnd("'"c).Length) Mod 2 = 1 Then length -= 1
                                If builder.Length > 0 Then builder.Append(" || ")
                                builder.AppendFormat(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, stringValue.Substring(i, length))
                                i += length
                            Loop
                            Return builder.ToString()
                        Case DbServerType.MySql
                            ' MySql also doubles backslashes, which it treats as an escape in
                            ' string literals; other servers only double quotes.
                            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, CStr(excelValue).Replace("'", "''").Replace("\", "\\"))
                        Case Else
                            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, CStr(excelValue).Replace("'", "''"))
                    End Select
                Case DbExcelType.GuidType
                    Select Case Server.ServerType
                        Case DbServerType.Oracle
                            ' On Oracle the dashes are removed from the GUID text before
                            ' formatting.
                            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, excelValue.ToString().Replace("-", "").Replace("'", "''"))
                        Case Else
                            Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, excelValue.ToString().Replace("'", "''"))
                    End Select
                Case DbExcelType.DateTimeType, DbExcelType.DateType
                    Dim dateTimeValue As DateTime = New DateTime()
                    If DbSqlHelper.TryParseDateTime(excelValue, dateTimeValue) Then
                        ' On MySql, a parsed value equal to this specific tick count is written as
                        ' the zero date literal, date-only for DateType columns.
                        If Server.ServerType = DbServerType.MySql AndAlso dateTimeValue = New DateTime(599264352000000000L) Then
                            If dataTypeProperties.ExcelType = DbExcelType.DateType Then
                                Return "'0000-00-00'"
                            Else
                                Return "'0000-00-00 00:00:00'"
                            End If
                        End If

                        ' Otherwise the value is formatted with the column's ToStringFormat under
                        ' the invariant culture and placed into SqlValueFormat.
                        Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, dateTimeValue.ToString(dataTypeProperties.ToStringFormat, CultureInfo.InvariantCulture))
                    End If
                Case DbExcelType.TimeType
                    Dim dateTimeValue As DateTime = New DateTime()
                    If DbSqlHelper.TryParseDateTime(excelValue, dateTimeValue) Then
                        Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, dateTimeValue.ToString(dataTypeProperties.ToStringFormat, CultureInfo.InvariantCulture))
                    End If
                Case DbExcelType.DateTimeOffsetType
                    Dim dateTimeValue As DateTime = New DateTime()
                    If DbSqlHelper.TryParseDateTime(excelValue, dateTimeValue) Then
                        Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, dateTimeValue.ToString(dataTypeProperties.ToStringFormat, CultureInfo.InvariantCulture))
                    End If
                Case DbExcelType.BooleanType
                    Dim booleanValue As Boolean = False
                    If DbSqlHelper.TryParseBoolean(excelValue, booleanValue) Then
                        ' Booleans are written as 1 or 0 inside SqlValueFormat.
                        Return String.Format(CultureInfo.InvariantCulture, dataTypeProperties.SqlValueFormat, If(booleanValue, "1", "0"))
                    End If
                Case DbExcelType.VariantType
                    ' Variant columns take their formatting from the value's own category.
                    Return ExcelValueToSqlValueByType(excelValue)
                Case Else
                    ' Unknown, NotSupported and other unlisted categories produce NULL without
                    ' trying the fallback.
                    Return "NULL"
            End Select
        Catch ex As InvalidCastException
        Catch ex As FormatException
        Catch ex As OverflowException
        Catch ex As ArgumentOutOfRangeException
        End Try

        ' Reached when no case returned a value or a caught exception ended the Try.
        If strong Then
            Throw New InvalidCastException(String.Format(CultureInfo.InvariantCulture, "Data type: {0} value: {1}", dataTypeProperties.DataType, excelValue))
        End If

        Return ExcelValueToSqlValueByType(excelValue)
    End Function

    ''' <summary>
    ''' Formats a value with the first type registered for its own category, using nullable and
    ''' strong both True. A value that its own category cannot render therefore throws
    ''' InvalidCastException rather than falling back again.
    ''' </summary>
    Public Function ExcelValueToSqlValueByType(ByVal excelValue As Object) As String
        If excelValue Is Nothing Then
            Return "NULL"
        End If

        Dim excelValueType As DbExcelType = DbSqlHelper.GetValueExcelType(excelValue)
        Dim dataTypeProperties As DbDataTypeProperties = GetDataTypeProperties(excelValueType)
        Return ExcelValueToSqlValue(excelValue, dataTypeProperties, True, True)
    End Function

    ''' <summary>
    ''' Works like ExcelValueToSqlValueByType, except that a value whose category resolves to
    ''' StringType properties is first tried as a date/time and then as a number. It is formatted as
    ''' whichever parses first, so a string that TryParseDateTime accepts is written as a date
    ''' literal rather than quoted text.
    ''' </summary>
    Public Function ExcelValueToSqlValueByValue(ByVal excelValue As Object) As String
        If excelValue Is Nothing Then
            Return "NULL"
        End If

        Dim excelValueType As DbExcelType = DbSqlHelper.GetValueExcelType(excelValue)
        Dim dataTypeProperties As DbDataTypeProperties = GetDataTypeProperties(excelValueType)

        Select Case dataTypeProperties.ExcelType
            Case DbExcelType.StringType
                Dim dateTimeValue As DateTime = New DateTime()
                Dim doubleValue As Double = 0
                If DbSqlHelper.TryParseDateTime(excelValue, dateTimeValue) Then
                    Return ExcelValueToSqlValueByType(dateTimeValue)
                ElseIf DbSqlHelper.TryParseDouble(excelValue, doubleValue) Then
                    Return ExcelValueToSqlValueByType(doubleValue)
                End If
        End Select

        Return ExcelValueToSqlValue(excelValue, dataTypeProperties, True, True)
    End Function
End Class
