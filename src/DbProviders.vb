Imports System.Globalization

''' <summary>
''' The known providers, and the provider of a connection string or of a configured provider
''' name.
''' </summary>
''' <remarks>
''' A .NET provider is named by its ADO.NET invariant name, which DbConnectionManager passes to
''' DbProviderFactories. An OLE DB, ODBC or DSN provider is named by the first part of its
''' connection string ("Provider=SQLOLEDB", "Driver={PostgreSQL Unicode}", "DSN=name"): no
''' factory has that name, so DbConnectionManager opens it by the connection string.
''' </remarks>
Friend NotInheritable Class DbProviders

    Private Sub New()
    End Sub

    ''' <summary>
    ''' One row for each provider: type, class, server, the first part of its connection
    ''' string. SQL Server Compact has a row for each of its versions; the first row of a type
    ''' is the provider of that type.
    ''' </summary>
    Private Shared ReadOnly Definitions As Object(,) = {
        {DbProviderType.SqlServerNet, DbProviderClassType.Net, DbServerType.SqlServer, "System.Data.SqlClient"},
        {DbProviderType.SqlServerOleDb, DbProviderClassType.OleDb, DbServerType.SqlServer, "Provider=SQLOLEDB"},
        {DbProviderType.SqlServerOleDb10, DbProviderClassType.OleDb, DbServerType.SqlServer, "Provider=SQLNCLI10"},
        {DbProviderType.SqlServerOleDb11, DbProviderClassType.OleDb, DbServerType.SqlServer, "Provider=SQLNCLI11"},
        {DbProviderType.SqlServerOdbc, DbProviderClassType.Odbc, DbServerType.SqlServer, "Driver={SQL Server}"},
        {DbProviderType.SqlServerOdbc10, DbProviderClassType.Odbc, DbServerType.SqlServer, "Driver={SQL Server Native Client 10.0}"},
        {DbProviderType.SqlServerOdbc11, DbProviderClassType.Odbc, DbServerType.SqlServer, "Driver={SQL Server Native Client 11.0}"},
        {DbProviderType.OracleNet, DbProviderClassType.Net, DbServerType.Oracle, "Oracle.ManagedDataAccess.Client"},
        {DbProviderType.OracleOleDb, DbProviderClassType.OleDb, DbServerType.Oracle, "Provider=OraOLEDB.Oracle"},
        {DbProviderType.OracleOleDbMS, DbProviderClassType.OleDb, DbServerType.Oracle, "Provider=MSDAORA"},
        {DbProviderType.OracleOdbc, DbProviderClassType.Odbc, DbServerType.Oracle, "Driver={Oracle in OraClient11g_home1}"},
        {DbProviderType.OracleOdbcMS, DbProviderClassType.Odbc, DbServerType.Oracle, "Driver={Microsoft ODBC for Oracle}"},
        {DbProviderType.DB2Net, DbProviderClassType.Net, DbServerType.DB2, "IBM.Data.DB2"},
        {DbProviderType.DB2OleDb, DbProviderClassType.OleDb, DbServerType.DB2, "Provider=IBMDADB2"},
        {DbProviderType.DB2OleDbMS, DbProviderClassType.OleDb, DbServerType.DB2, "Provider=DB2OLEDB"},
        {DbProviderType.DB2Odbc, DbProviderClassType.Odbc, DbServerType.DB2, "Driver={IBM DB2 ODBC DRIVER}"},
        {DbProviderType.MySqlNet, DbProviderClassType.Net, DbServerType.MySql, "MySql.Data.MySqlClient"},
        {DbProviderType.MySqlOleDb, DbProviderClassType.OleDb, DbServerType.MySql, "Provider=MySQLProv"},
        {DbProviderType.MySqlOdbc, DbProviderClassType.Odbc, DbServerType.MySql, "Driver={MySQL ODBC 8.0 Unicode Driver}"},
        {DbProviderType.NuoDbNet, DbProviderClassType.Net, DbServerType.NuoDB, "NuoDb.Data.Client"},
        {DbProviderType.NuoDbOdbc, DbProviderClassType.Odbc, DbServerType.NuoDB, "Driver={NuoDB ODBC Driver}"},
        {DbProviderType.PostgreSqlNet, DbProviderClassType.Net, DbServerType.PostgreSQL, "Npgsql"},
        {DbProviderType.PostgreSqlOdbc, DbProviderClassType.Odbc, DbServerType.PostgreSQL, "Driver={PostgreSQL Unicode}"},
        {DbProviderType.SqlServerCeNet, DbProviderClassType.Net, DbServerType.SqlServerCE, "System.Data.SqlServerCe.4.0"},
        {DbProviderType.SqlServerCeNet, DbProviderClassType.Net, DbServerType.SqlServerCE, "System.Data.SqlServerCe.3.5"},
        {DbProviderType.SqlServerCeOleDb, DbProviderClassType.OleDb, DbServerType.SqlServerCE, "Provider=Microsoft.SQLSERVER.CE.OLEDB.4.0"},
        {DbProviderType.SqlServerCeOleDb, DbProviderClassType.OleDb, DbServerType.SqlServerCE, "Provider=Microsoft.SQLSERVER.CE.OLEDB.3.5"},
        {DbProviderType.GaltarioText, DbProviderClassType.Text, DbServerType.Text, "Galtario.Data.Text"},
        {DbProviderType.GaltarioWeb, DbProviderClassType.Web, DbServerType.OData, "Galtario.Data.Web"}
    }

    ''' <summary>Made on first use, one for each row of Definitions.</summary>
    Private Shared ReadOnly Providers As New Dictionary(Of String, DbProvider)(StringComparer.OrdinalIgnoreCase)

    Private Shared _NotInitializedProvider As DbProvider
    Private Shared _UnknownProvider As DbProvider

    Friend Shared ReadOnly Property NotInitializedProvider As DbProvider
        Get
            If _NotInitializedProvider Is Nothing Then
                _NotInitializedProvider = New DbProvider(String.Empty, String.Empty, DbProviderClassType.NotInitialized, DbProviderType.NotInitialized, DbServerType.NotInitialized)
            End If
            Return _NotInitializedProvider
        End Get
    End Property

    Private Shared ReadOnly Property UnknownProvider As DbProvider
        Get
            If _UnknownProvider Is Nothing Then
                _UnknownProvider = New DbProvider(String.Empty, String.Empty, DbProviderClassType.Unknown, DbProviderType.Unknown, DbServerType.Unknown)
            End If
            Return _UnknownProvider
        End Get
    End Property

    Friend Shared ReadOnly Property SqlServerNetProvider As DbProvider
        Get
            Return GetProvider(DbProviderType.SqlServerNet)
        End Get
    End Property

    Friend Shared ReadOnly Property NuoDbNetProvider As DbProvider
        Get
            Return GetProvider(DbProviderType.NuoDbNet)
        End Get
    End Property

    ''' <summary>The provider of the given row: its ID is the first part of its connection string.</summary>
    Private Shared Function GetProvider(ByVal index As Integer) As DbProvider
        Dim providerID As String = CStr(Definitions(index, 3))
        Dim provider As DbProvider = Nothing
        If Not Providers.TryGetValue(providerID, provider) Then
            provider = CreateProvider(index, providerID)
            Providers.Add(providerID, provider)
        End If
        Return provider
    End Function

    Private Shared Function GetProvider(ByVal providerType As DbProviderType) As DbProvider
        For i As Integer = 0 To Definitions.GetLength(0) - 1
            If CType(Definitions(i, 0), DbProviderType) = providerType Then Return GetProvider(i)
        Next
        Return UnknownProvider
    End Function

    ''' <summary>
    ''' A provider of the given row under the ID found in a connection string, such as
    ''' "Driver={MySQL ODBC 5.3 Unicode Driver}", so that strings built back keep it.
    ''' </summary>
    Private Shared Function CreateProvider(ByVal index As Integer, ByVal providerID As String) As DbProvider
        Return New DbProvider(providerID, providerID,
                              CType(Definitions(index, 1), DbProviderClassType),
                              CType(Definitions(index, 0), DbProviderType),
                              CType(Definitions(index, 2), DbServerType))
    End Function

    ''' <summary>The known provider of the row, or a provider of that row under the ID found.</summary>
    Private Shared Function GetProvider(ByVal index As Integer, ByVal providerID As String) As DbProvider
        If String.Equals(CStr(Definitions(index, 3)), providerID, StringComparison.OrdinalIgnoreCase) Then Return GetProvider(index)
        Return CreateProvider(index, providerID)
    End Function

    ''' <summary>
    ''' Knows a connection string by its first part: a .NET provider name
    ''' ("System.Data.SqlServerCe.4.0;Data Source=x.sdf"), Provider=, Driver= or DSN=. An empty
    ''' string gives NotInitializedProvider; any other string, a provider of Unknown server type.
    ''' </summary>
    Friend Shared Function GetProvider(ByVal connectionString As String) As DbProvider
        If String.IsNullOrEmpty(connectionString) Then Return NotInitializedProvider

        Dim firstPart As String = connectionString.Trim()
        Dim index As Integer = firstPart.IndexOf(";"c)
        If index >= 0 Then firstPart = firstPart.Substring(0, index).Trim()

        index = firstPart.IndexOf("="c)
        If index < 0 Then
            Return GetNetProvider(firstPart)
        End If

        Dim key As String = firstPart.Substring(0, index).Trim()
        Dim value As String = firstPart.Substring(index + 1).Trim()
        Select Case key.ToUpperInvariant()
            Case "PROVIDER"
                Return GetOleDbProvider(value)
            Case "DRIVER"
                Return GetOdbcProvider(value)
            Case "DSN"
                Return GetDsnProvider(value)
        End Select
        Return UnknownProvider
    End Function

    ''' <summary>
    ''' Takes the provider name of a configured connection: a .NET provider name decides; any
    ''' other name, such as System.Data.Odbc, or none leaves it to the connection string.
    ''' </summary>
    Friend Shared Function GetProvider(ByVal providerName As String, ByVal connectionString As String) As DbProvider
        If Not String.IsNullOrEmpty(providerName) Then
            Dim provider As DbProvider = GetNetProvider(providerName.Trim())
            If provider.ProviderClassType = DbProviderClassType.Net Then Return provider
        End If
        Return GetProvider(connectionString)
    End Function

    Private Shared Function GetNetProvider(ByVal providerName As String) As DbProvider
        For i As Integer = 0 To Definitions.GetLength(0) - 1
            Select Case CType(Definitions(i, 1), DbProviderClassType)
                Case DbProviderClassType.Net, DbProviderClassType.Text, DbProviderClassType.Web
                    If String.Equals(CStr(Definitions(i, 3)), providerName, StringComparison.OrdinalIgnoreCase) Then Return GetProvider(i)
            End Select
        Next
        Return UnknownProvider
    End Function

    ''' <summary>Also knows versioned names, such as SQLOLEDB.1 or OraOLEDB.Oracle.1.</summary>
    Private Shared Function GetOleDbProvider(ByVal name As String) As DbProvider
        For i As Integer = 0 To Definitions.GetLength(0) - 1
            If CType(Definitions(i, 1), DbProviderClassType) = DbProviderClassType.OleDb Then
                Dim knownName As String = CStr(Definitions(i, 3)).Substring("Provider=".Length)
                If String.Equals(name, knownName, StringComparison.OrdinalIgnoreCase) OrElse
                   name.StartsWith(knownName & ".", StringComparison.OrdinalIgnoreCase) Then
                    Return GetProvider(i, "Provider=" & name)
                End If
            End If
        Next
        Return UnknownProvider
    End Function

    Private Shared Function GetOdbcProvider(ByVal driver As String) As DbProvider
        If driver.StartsWith("{", StringComparison.Ordinal) AndAlso driver.EndsWith("}", StringComparison.Ordinal) Then
            driver = driver.Substring(1, driver.Length - 2).Trim()
        End If
        Dim providerType As DbProviderType = GetOdbcProviderType(driver)
        If providerType = DbProviderType.Unknown Then Return UnknownProvider
        For i As Integer = 0 To Definitions.GetLength(0) - 1
            If CType(Definitions(i, 0), DbProviderType) = providerType Then
                Return GetProvider(i, "Driver={" & driver & "}")
            End If
        Next
        Return UnknownProvider
    End Function

    ''' <summary>
    ''' The provider type of an ODBC driver name: the known names, and the names that a
    ''' driver's versions and builds take, such as "MySQL ODBC 5.3 ANSI Driver", "MariaDB ODBC
    ''' 3.1 Driver", "PostgreSQL ANSI(x64)" or "Oracle in instantclient_19_3".
    ''' </summary>
    Private Shared Function GetOdbcProviderType(ByVal driver As String) As DbProviderType
        Dim name As String = driver.ToUpperInvariant()
        Select Case name
            Case "SQL SERVER"
                Return DbProviderType.SqlServerOdbc
            Case "SQL SERVER NATIVE CLIENT 10.0"
                Return DbProviderType.SqlServerOdbc10
            Case "SQL SERVER NATIVE CLIENT 11.0"
                Return DbProviderType.SqlServerOdbc11
            Case "MICROSOFT ODBC FOR ORACLE"
                Return DbProviderType.OracleOdbcMS
        End Select
        If name.StartsWith("ODBC DRIVER ", StringComparison.Ordinal) AndAlso name.EndsWith(" FOR SQL SERVER", StringComparison.Ordinal) Then Return DbProviderType.SqlServerOdbc
        If name.StartsWith("ORACLE", StringComparison.Ordinal) Then Return DbProviderType.OracleOdbc
        If name.StartsWith("IBM DB2", StringComparison.Ordinal) OrElse name.StartsWith("IBM DATA SERVER", StringComparison.Ordinal) Then Return DbProviderType.DB2Odbc
        If name.StartsWith("MYSQL", StringComparison.Ordinal) OrElse name.StartsWith("MARIADB", StringComparison.Ordinal) Then Return DbProviderType.MySqlOdbc
        If name.StartsWith("NUODB", StringComparison.Ordinal) Then Return DbProviderType.NuoDbOdbc
        If name.StartsWith("POSTGRESQL", StringComparison.Ordinal) OrElse name.StartsWith("PSQLODBC", StringComparison.Ordinal) Then Return DbProviderType.PostgreSqlOdbc
        Return DbProviderType.Unknown
    End Function

    ''' <summary>
    ''' A DSN provider takes its server from the driver that the data source names
    ''' (OdbcTools.DsnDriver); a data source with no driver found is unknown.
    ''' </summary>
    Private Shared Function GetDsnProvider(ByVal dsnName As String) As DbProvider
        Dim driver As String = OdbcTools.DsnDriver(dsnName)
        If String.IsNullOrEmpty(driver) Then Return UnknownProvider
        Dim provider As DbProvider = GetOdbcProvider(driver)
        If provider.ProviderClassType <> DbProviderClassType.Odbc Then Return UnknownProvider
        Dim providerID As String = String.Format(CultureInfo.InvariantCulture, "DSN={0}", dsnName)
        Return New DbProvider(providerID, providerID, DbProviderClassType.Dsn, provider.ProviderType, provider.Server.ServerType)
    End Function
End Class
