Imports System.Globalization
Imports System.Text

''' <summary>
''' A database management system: how its names, parameters, scripts and rows are written,
''' which connection parts it takes, its data types and its metadata queries. The subclasses
''' set these in their constructors; a plain instance stands for an unknown server.
''' </summary>
Public Class DbServer

    Friend Sub New(ByVal serverType As DbServerType)
        _ServerType = serverType
        _DataTypes = New DbDataTypes(Me)
    End Sub

    Public Function DebugName() As String
        Return String.Format(CultureInfo.InvariantCulture, "DbServer({0}, {1})", _ServerType, Name)
    End Function

    Private _ServerType As DbServerType
    Public ReadOnly Property ServerType As DbServerType
        Get
            Return _ServerType
        End Get
    End Property

    Public Property Name As String

    Friend _Queries As IDbServerQueries
    Friend ReadOnly Property Queries As IDbServerQueries
        Get
            Return _Queries
        End Get
    End Property

    Private _DataTypes As DbDataTypes
    Public ReadOnly Property DataTypes As DbDataTypes
        Get
            Return _DataTypes
        End Get
    End Property

    Public Property DefaultProvider As String
    Public Property PortDelimiter As String

    Public Property IsServerSupported As Boolean
    Public Property IsServerEmptySupported As Boolean
    Public Property IsDatabaseSupported As Boolean
    Public Property IsDatabaseDiscoverable As Boolean
    Public Property IsFileNameSupported As Boolean
    Public Property IsIntegratedSecuritySupported As Boolean
    Public Property IsIntegratedSecurityByDefault As Boolean
    Public Property IsUserNameSupported As Boolean
    Public Property IsPasswordSupported As Boolean
    Public Property IsPasswordRequired As Boolean
    Public Property IsServerNameCaseSensitive As Boolean
    Public Property IsSqlDB As Boolean
    Public Property IsStoredProcedureSupported As Boolean
    Public Property IsSchemaRequired As Boolean
    Public Property IsSchemaSupported As Boolean
    Public Property IsDatabaseObjectInUppercase As Boolean
    Public Property IsDatabaseObjectInLowercase As Boolean
    Public Property IsColumnNameInUppercase As Boolean
    Public Property IsColumnNameInLowercase As Boolean
    Public Property IsHandlers2Supported As Boolean
    Public Property IsCommandTimeoutSupported As Boolean = True

    Public ReadOnly Property IsOData As Boolean
        Get
            Return _ServerType = DbServerType.OData
        End Get
    End Property

    Public ReadOnly Property IsText As Boolean
        Get
            Return _ServerType = DbServerType.Text
        End Get
    End Property

    ''' <summary>Only SQL databases can hold saved connections and settings.</summary>
    Public ReadOnly Property IsSaveToDB As Boolean
        Get
            Return IsSqlDB
        End Get
    End Property

    Public Property FileNameFilter As String
    Public Property ObjectNameFormat As String
    Public Property ColumnNameFormat As String
    Public Property ParameterNameFormat As String
    Public Property CodeParameterFormat As String
    Public Property SqlParameterPattern As String

    Public Property ExecuteProcedureFormat As String
    ''' <summary>Execute formats by object type, such as FUNCTION; a .NET provider looks up the type with a _NET suffix.</summary>
    Public ReadOnly Property ExecuteFormats As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The format registered for the object type, else ExecuteProcedureFormat.</summary>
    Public Function ExecuteFormat(ByVal objectType As String) As String
        Dim format As String = Nothing
        If objectType Is Nothing Then Return ExecuteProcedureFormat
        If ExecuteFormats.TryGetValue(objectType, format) Then Return format
        Return ExecuteProcedureFormat
    End Function

    Public Property QueryPreamble As String
    Public Property MergeBySelect As Boolean
    Public Property ScriptGroupTerminator As String
    Public Property ScriptBatchTerminator As String
    Public Property ScriptPrintCommand As String

    Public Property InsertRowFormat As String
    Public Property UpdateRowFormat As String
    Public Property DeleteRowFormat As String
    Public Property InsertIdentityOnFormat As String = String.Empty
    Public Property InsertIdentityOffFormat As String = String.Empty
    Public Property PrintTotalFormat As String

    ''' <summary>The rowset of routine parameters, or Nothing when the server gives a parameter list to parse.</summary>
    Public Property InformationSchemaObjectParameters As String
    ''' <summary>One row of that rowset: {0} schema, {1} name, {2} position, {3} parameter name, {4} data type.</summary>
    Public Property InformationSchemaObjectParameterFormatString As String

    Protected _ParamListParser As Func(Of String, String, String, String)

    ''' <summary>
    ''' Turns the parameter list text of a routine into a parameter rowset, or Nothing when the
    ''' server has no parser.
    ''' </summary>
    Public Function ParamListParser(ByVal schema As String, ByVal name As String, ByVal paramList As String) As String
        If _ParamListParser Is Nothing Then Return Nothing
        Return _ParamListParser(schema, name, paramList)
    End Function

    ''' <summary>
    ''' A rowset of the given parameter names, one row each, built with
    ''' InformationSchemaObjectParameterFormatString; Nothing when there are no names.
    ''' </summary>
    Public Function GetInformationSchemaObjectParameters(ByVal schema As String, ByVal name As String, ByVal names As IList(Of String)) As String
        If names Is Nothing OrElse names.Count = 0 OrElse String.IsNullOrEmpty(InformationSchemaObjectParameterFormatString) Then Return Nothing

        Dim fromClause As String = Nothing
        Select Case _ServerType
            Case DbServerType.Oracle
                fromClause = " FROM DUAL"
            Case DbServerType.DB2
                fromClause = " FROM SYSIBM.SYSDUMMY1"
        End Select

        Dim sb As New StringBuilder("(")
        For i As Integer = 0 To names.Count - 1
            If i > 0 Then sb.Append(" UNION ALL ")
            sb.Append("SELECT")
            sb.AppendFormat(CultureInfo.InvariantCulture, InformationSchemaObjectParameterFormatString,
                If(schema, "").Replace("'", "''"), If(name, "").Replace("'", "''"), i + 1, names(i).Replace("'", "''"), "")
            sb.Append(fromClause)
        Next
        sb.Append(")")
        Return sb.ToString()
    End Function

    ''' <summary>The object as the server's SQL names it, each part formatted with ObjectNameFormat.</summary>
    Public Function GetCanonicObject(ByVal schema As String, ByVal name As String) As String
        Dim format As String = If(String.IsNullOrEmpty(ObjectNameFormat), "{0}", ObjectNameFormat)
        If String.IsNullOrEmpty(schema) Then Return String.Format(CultureInfo.InvariantCulture, format, name)
        Return String.Format(CultureInfo.InvariantCulture, format, schema) & "." & String.Format(CultureInfo.InvariantCulture, format, name)
    End Function

    Public Function GetCanonicObject(ByVal queryObject As String) As String
        Dim schema As String = Nothing
        Dim name As String = Nothing
        DbSqlHelper.ParseQueryObject(queryObject, schema, name)
        Return GetCanonicObject(schema, name)
    End Function

    Public Function GetQueryObject(ByVal schema As String, ByVal name As String) As String
        Return GetCanonicObject(schema, name)
    End Function

    ''' <summary>Registers the type that values of no known type take.</summary>
    Protected Sub RegisterVariantDataType()
        DataTypes.AddDataType("variant", DbExcelType.VariantType, DbType.Object, "{0}", ColumnNameFormat, True, "{0}", Nothing)
    End Sub

    Public Overridable Function GenerateCreateTableSql(ByVal schema As String, ByVal name As String, ByVal isNewSchema As Boolean, ByVal isNewTable As Boolean, ByVal fields As IEnumerable(Of IDbCreateTableFieldInfo), ByVal seed As Integer) As String
        Throw New UnsupportedDbFeaturesException(_ServerType)
    End Function

    ''' <summary>
    ''' Takes the comma off the last column line of a CREATE TABLE script, for a table with no
    ''' primary key to close the column list.
    ''' </summary>
    Protected Shared Sub RemoveLastComma(ByVal sql As StringBuilder)
        Dim index As Integer = sql.Length - Environment.NewLine.Length - 1
        If sql.Chars(index) = ","c Then sql.Remove(index, 1)
    End Sub

End Class
