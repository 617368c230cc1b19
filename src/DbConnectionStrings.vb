Imports System.Data.Common

''' <summary>
''' Reads the parts of a connection string and builds connection strings from parts.
''' </summary>
''' <remarks>
''' A database connection string is the one the provider opens: a .NET provider gets it without
''' its name. An Excel connection string names its provider first, as GetProvider reads it:
''' "Npgsql;Host=...", "Provider=SQLOLEDB;...", "Driver={PostgreSQL Unicode};...", "DSN=name;...".
''' </remarks>
Friend NotInheritable Class DbConnectionStrings

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gets the parts from ConnectionStringParts and, for the .NET, Text and Web classes, puts the
    ''' provider name first, because those parts carry no provider keyword. For example, with the
    ''' provider made from the Npgsql row, server "db", database "sales" and user "u", the parts
    ''' Host=db, Database=sales and Username=u come out as
    ''' "Npgsql;Host=db;Database=sales;Username=u". OLE DB, ODBC and DSN parts already begin with
    ''' Provider=, Driver= or DSN=, so they are joined as they are.
    ''' </summary>
    Friend Shared Function ExcelConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal password As String, ByVal extended As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String
        Dim parts As List(Of String) = ConnectionStringParts(provider, server, database, fileName, userName, password, extended, encrypt, trust)
        If parts Is Nothing Then Return Nothing
        Select Case provider.ProviderClassType
            Case DbProviderClassType.Net, DbProviderClassType.Text, DbProviderClassType.Web
                parts.Insert(0, provider.ProviderName)
        End Select
        Return String.Join(";", parts)
    End Function

    ''' <summary>
    ''' The same parts joined without a leading name, so a .NET provider gets only its keywords,
    ''' while an OLE DB, ODBC or DSN string still starts with its ProviderID part. Returns Nothing
    ''' for any provider that ConnectionStringParts rejects.
    ''' </summary>
    Friend Shared Function DatabaseConnectionString(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal password As String, ByVal extended As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As String
        Dim parts As List(Of String) = ConnectionStringParts(provider, server, database, fileName, userName, password, extended, encrypt, trust)
        If parts Is Nothing Then Return Nothing
        Return String.Join(";", parts)
    End Function

    ''' <summary>
    ''' The keys are tried in order and the first one present wins, so a string holding both Server
    ''' and Data Source returns the Server value. Dbq and Location are the server keys written for
    ''' Oracle ODBC and MySQL OLE DB.
    ''' </summary>
    Friend Shared Function Server(ByVal connectionString As String) As String
        Return GetValue(connectionString, "Server", "Host", "Hostname", "Address", "Addr", "Network Address", "Location", "Data Source", "DataSource", "Dbq")
    End Function

    Friend Shared Function Port(ByVal connectionString As String) As String
        Return GetValue(connectionString, "Port", "Network Port")
    End Function

    Friend Shared Function Database(ByVal connectionString As String) As String
        Return GetValue(connectionString, "Database", "Initial Catalog", "DB")
    End Function

    ''' <summary>
    ''' SQL Server Compact and text strings hold their file under Data Source, so their file name
    ''' comes back through Server, not here.
    ''' </summary>
    Friend Shared Function FileName(ByVal connectionString As String) As String
        Return GetValue(connectionString, "AttachDbFilename", "Initial File Name")
    End Function

    Friend Shared Function UserName(ByVal connectionString As String) As String
        Return GetValue(connectionString, "User ID", "UID", "UserID", "User", "Username", "User Name")
    End Function

    Friend Shared Function Password(ByVal connectionString As String) As String
        Return GetValue(connectionString, "Password", "PWD", "SSCE:Database Password")
    End Function

    Friend Shared Function CodePage(ByVal connectionString As String) As String
        Return GetValue(connectionString, "CodePage", "Code Page")
    End Function

    ''' <summary>
    ''' IsTrue takes SSPI, Yes and 1, so each of the forms that ConnectionStringParts writes for
    ''' these keys reads as True: Integrated Security=SSPI or True, Trusted_Connection=Yes and
    ''' OSAuthent=1.
    ''' </summary>
    Friend Shared Function IntegratedSecurity(ByVal connectionString As String) As Boolean
        Return IsTrue(GetValue(connectionString, "Integrated Security", "Trusted_Connection", "OSAuthent"))
    End Function

    Friend Shared Function Encrypt(ByVal connectionString As String) As Boolean
        Return IsTrue(GetValue(connectionString, "Encrypt", "Encrypt Database", "SSCE:Encrypt Database", "Use Encryption for Data"))
    End Function

    Friend Shared Function Trust(ByVal connectionString As String) As Boolean
        Return IsTrue(GetValue(connectionString, "TrustServerCertificate", "Trust Server Certificate"))
    End Function

    ''' <summary>
    ''' "srv" and "1433" with "," give "srv,1433"; with ";Port=" "srv;Port=1433". A server that
    ''' already holds the delimiter is kept.
    ''' </summary>
    Friend Shared Function AddPort(ByVal server As String, ByVal port As String, ByVal portDelimiter As String) As String
        ' Returns the server unchanged when there is no server, no port or no delimiter, so
        ' nothing half-formed such as "srv," is ever built.
        If String.IsNullOrEmpty(server) OrElse String.IsNullOrEmpty(port) OrElse String.IsNullOrEmpty(portDelimiter) Then Return server
        ' The search ignores case, so "srv;port=1" is kept as it is when the delimiter is
        ' ";Port=", and a port is never added twice.
        If server.IndexOf(portDelimiter, StringComparison.OrdinalIgnoreCase) >= 0 Then Return server
        Return server & portDelimiter & port
    End Function

    ''' <summary>
    ''' The parts of the connection string in the keywords of the provider, its first part
    ''' (Provider=, Driver=, DSN=) included except for .NET providers; Nothing for a provider
    ''' of no known server. No user name means integrated security where the server has it.
    ''' </summary>
    Private Shared Function ConnectionStringParts(ByVal provider As DbProvider, ByVal server As String, ByVal database As String, ByVal fileName As String, ByVal userName As String, ByVal password As String, ByVal extended As String, ByVal encrypt As Boolean, ByVal trust As Boolean) As List(Of String)
        ' A null provider gives Nothing, which the two public builders pass back to their callers.
        If provider Is Nothing Then Return Nothing
        Dim parts As New List(Of String)
        Dim isOdbc As Boolean = False
        ' The class decides the first part. OLE DB and ODBC/DSN add their ProviderID, .NET, Text
        ' and Web add nothing, and any other class, such as NotInitialized or Unknown, gives
        ' Nothing.
        Select Case provider.ProviderClassType
            Case DbProviderClassType.OleDb
                parts.Add(provider.ProviderID)
            Case DbProviderClassType.Odbc, DbProviderClassType.Dsn
                parts.Add(provider.ProviderID)
                ' isOdbc makes AddPart quote values in braces, following ODBC rules.
                isOdbc = True
            Case DbProviderClassType.Net, DbProviderClassType.Text, DbProviderClassType.Web
            Case Else
                Return Nothing
        End Select
        ' Integrated security is used only when no user name is given and the server supports it,
        ' so any user name turns it off.
        Dim integrated As Boolean = String.IsNullOrEmpty(userName) AndAlso provider.Server.IsIntegratedSecuritySupported
        Dim host As String = server
        Dim hostPort As String = Nothing
        ' DB2 servers may be written as "host:port" and are split at the first colon, so
        ' "db2srv:50000" gives host "db2srv" and hostPort "50000". IndexOf > 0 leaves a leading
        ' colon unsplit. Only the DB2 OLE DB and ODBC cases read host and hostPort; DB2Net takes
        ' the server whole.
        If Not String.IsNullOrEmpty(server) AndAlso provider.Server.ServerType = DbServerType.DB2 AndAlso server.IndexOf(":"c) > 0 Then
            host = server.Substring(0, server.IndexOf(":"c))
            hostPort = server.Substring(server.IndexOf(":"c) + 1)
        End If

        Select Case provider.ProviderType
            Case DbProviderType.SqlServerNet
                ' Passing False leaves the server unquoted, so a port added by AddPart, such as
                ' ",1433", stays readable to the provider.
                AddPart(parts, "Data Source", server, isOdbc, False)
                AddPart(parts, "Initial Catalog", database, isOdbc)
                AddPart(parts, "AttachDbFilename", fileName, isOdbc)
                AddCredentials(parts, integrated, "Integrated Security=True", "User ID", userName, "Password", password, isOdbc)
                If encrypt Then parts.Add("Encrypt=True")
                If trust Then parts.Add("TrustServerCertificate=True")
            Case DbProviderType.SqlServerOleDb, DbProviderType.SqlServerOleDb10, DbProviderType.SqlServerOleDb11
                AddPart(parts, "Data Source", server, isOdbc, False)
                AddPart(parts, "Initial Catalog", database, isOdbc)
                AddPart(parts, "Initial File Name", fileName, isOdbc)
                AddCredentials(parts, integrated, "Integrated Security=SSPI", "User ID", userName, "Password", password, isOdbc)
                If encrypt Then parts.Add("Encrypt=Yes")
                If trust Then parts.Add("TrustServerCertificate=Yes")
            Case DbProviderType.SqlServerOdbc, DbProviderType.SqlServerOdbc10, DbProviderType.SqlServerOdbc11
                AddPart(parts, "Server", server, isOdbc, False)
                AddPart(parts, "Database", database, isOdbc)
                AddPart(parts, "AttachDbFilename", fileName, isOdbc)
                AddCredentials(parts, integrated, "Trusted_Connection=Yes", "Uid", userName, "Pwd", password, isOdbc)
                If encrypt Then parts.Add("Encrypt=Yes")
                If trust Then parts.Add("TrustServerCertificate=Yes")
            Case DbProviderType.OracleNet
                AddPart(parts, "Data Source", server, isOdbc, False)
                ' "User Id=/" is the OS-authentication form written for integrated security here;
                ' otherwise a user and password are written.
                AddCredentials(parts, integrated, "User Id=/", "User Id", userName, "Password", password, isOdbc)
            Case DbProviderType.OracleOleDb
                AddPart(parts, "Data Source", server, isOdbc, False)
                AddCredentials(parts, integrated, "OSAuthent=1", "User ID", userName, "Password", password, isOdbc)
            Case DbProviderType.OracleOleDbMS
                AddPart(parts, "Data Source", server, isOdbc, False)
                AddCredentials(parts, integrated, "Integrated Security=SSPI", "User ID", userName, "Password", password, isOdbc)
            Case DbProviderType.OracleOdbc
                AddPart(parts, "Dbq", server, isOdbc, False)
                ' Passing False and Nothing makes AddCredentials always write Uid and Pwd for this
                ' driver.
                AddCredentials(parts, False, Nothing, "Uid", userName, "Pwd", password, isOdbc)
            Case DbProviderType.OracleOdbcMS
                AddPart(parts, "Server", server, isOdbc, False)
                AddCredentials(parts, False, Nothing, "Uid", userName, "Pwd", password, isOdbc)
            Case DbProviderType.DB2Net
                AddPart(parts, "Server", server, isOdbc, False)
                AddPart(parts, "Database", database, isOdbc)
                AddCredentials(parts, False, Nothing, "UID", userName, "PWD", password, isOdbc)
            Case DbProviderType.DB2OleDb, DbProviderType.DB2Odbc
                AddPart(parts, "Database", database, isOdbc)
                AddPart(parts, "Hostname", host, isOdbc, False)
                AddPart(parts, "Port", hostPort, isOdbc, False)
                ' Protocol=TCPIP is added only when a host was given, so a database-only string
                ' carries no protocol part.
                If Not String.IsNullOrEmpty(host) Then parts.Add("Protocol=TCPIP")
                AddCredentials(parts, False, Nothing, "Uid", userName, "Pwd", password, isOdbc)
            Case DbProviderType.DB2OleDbMS
                If Not String.IsNullOrEmpty(host) Then parts.Add("Network Transport Library=TCPIP")
                AddPart(parts, "Network Address", host, isOdbc, False)
                AddPart(parts, "Network Port", hostPort, isOdbc, False)
                AddPart(parts, "Initial Catalog", database, isOdbc)
                AddCredentials(parts, integrated, "Integrated Security=SSPI", "User ID", userName, "Password", password, isOdbc)
            Case DbProviderType.MySqlNet, DbProviderType.MySqlOdbc
                AddPart(parts, "Server", server, isOdbc, False)
                AddPart(parts, "Database", database, isOdbc)
                AddCredentials(parts, False, Nothing, "Uid", userName, "Pwd", password, isOdbc)
            Case DbProviderType.MySqlOleDb
                ' For this provider the server goes under Location and the database under Data
                ' Source.
                AddPart(parts, "Location", server, isOdbc, False)
                AddPart(parts, "Data Source", database, isOdbc)
                AddCredentials(parts, False, Nothing, "User ID", userName, "Password", password, isOdbc)
            Case DbProviderType.NuoDbNet, DbProviderType.NuoDbOdbc
                AddPart(parts, "Server", server, isOdbc, False)
                AddPart(parts, "Database", database, isOdbc)
                AddCredentials(parts, False, Nothing, "User", userName, "Password", password, isOdbc)
            Case DbProviderType.PostgreSqlNet
                AddPart(parts, "Host", server, isOdbc, False)
                AddPart(parts, "Database", database, isOdbc)
                AddCredentials(parts, False, Nothing, "Username", userName, "Password", password, isOdbc)
            Case DbProviderType.PostgreSqlOdbc
                AddPart(parts, "Server", server, isOdbc, False)
                AddPart(parts, "Database", database, isOdbc)
                AddCredentials(parts, False, Nothing, "Uid", userName, "Pwd", password, isOdbc)
            Case DbProviderType.SqlServerCeNet
                ' SQL Server Compact is file-based: only the file, the password and encryption are
                ' written, and the server, database and user are ignored.
                AddPart(parts, "Data Source", fileName, isOdbc)
                AddPart(parts, "Password", password, isOdbc)
                If encrypt Then parts.Add("Encrypt Database=True")
            Case DbProviderType.SqlServerCeOleDb
                AddPart(parts, "Data Source", fileName, isOdbc)
                AddPart(parts, "SSCE:Database Password", password, isOdbc)
                If encrypt Then parts.Add("SSCE:Encrypt Database=True")
            Case DbProviderType.GaltarioText
                AddPart(parts, "Data Source", fileName, isOdbc)
            Case DbProviderType.GaltarioWeb
                AddPart(parts, "Data Source", server, isOdbc, False)
            ' A provider type with no case here gives Nothing, even when its class passed the
            ' first check.
            Case Else
                Return Nothing
        End Select
        ' Extended text is appended last and verbatim, without quoting, so it can hold several
        ' key=value pairs separated by semicolons.
        If Not String.IsNullOrEmpty(extended) Then parts.Add(extended)
        Return parts
    End Function

    Private Shared Sub AddCredentials(ByVal parts As List(Of String), ByVal integrated As Boolean, ByVal integratedPart As String, ByVal userKey As String, ByVal userName As String, ByVal passwordKey As String, ByVal password As String, ByVal isOdbc As Boolean)
        ' A Nothing integratedPart means the provider has no integrated form, so user and password
        ' are written even when integrated is True.
        If integrated AndAlso integratedPart IsNot Nothing Then
            parts.Add(integratedPart)
        Else
            ' AddPart skips empty values, so with no user name and no password, no credential part
            ' is added at all.
            AddPart(parts, userKey, userName, isOdbc)
            AddPart(parts, passwordKey, password, isOdbc)
        End If
    End Sub

    ''' <summary>
    ''' Adds "key=value" for a value that is not empty. A value with a delimiter or a quote in it
    ''' is quoted: in braces for ODBC, in double quotes otherwise. A server keeps its text, as
    ''' its ";Port=" part is added by AddPort.
    ''' </summary>
    Private Shared Sub AddPart(ByVal parts As List(Of String), ByVal key As String, ByVal value As String, ByVal isOdbc As Boolean, Optional ByVal quote As Boolean = True)
        ' Empty or null values add no part, which is what lets every case above pass optional
        ' values without checks.
        If String.IsNullOrEmpty(value) Then Exit Sub
        ' Quoting is triggered by a semicolon, a brace, a double or single quote, or leading or
        ' trailing whitespace. For example, "a;b" becomes "{a;b}" under ODBC and "\"a;b\""
        ' otherwise.
        If quote AndAlso (value.IndexOfAny({";"c, "{"c, "}"c, """"c, "'"c}) >= 0 OrElse value.Trim().Length <> value.Length) Then
            If isOdbc Then
                ' Closing braces are doubled inside the braces, so "p}w" becomes "{p}}w}".
                value = "{" & value.Replace("}", "}}") & "}"
            Else
                ' Double quotes are doubled inside the quotes, so pa"ss becomes "pa""ss".
                value = """" & value.Replace("""", """""") & """"
            End If
        End If
        parts.Add(key & "=" & value)
    End Sub

    ''' <summary>
    ''' The value is trimmed and compared case-insensitively. Any value other than the four listed,
    ''' including "false", "no" or "0", gives False.
    ''' </summary>
    Private Shared Function IsTrue(ByVal value As String) As Boolean
        If String.IsNullOrEmpty(value) Then Return False
        Select Case value.Trim().ToUpperInvariant()
            Case "TRUE", "YES", "SSPI", "1"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The value of the first of the keys that the string has, ignoring case; else Nothing. A
    ''' leading .NET provider name, which has no "=", is dropped; an ODBC string (Driver=, DSN=)
    ''' is read by ODBC rules, its values quoted in braces.
    ''' </summary>
    Private Shared Function GetValue(ByVal connectionString As String, ByVal ParamArray keys As String()) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        ' A first part with no "=" is a .NET provider name and is dropped, so "Npgsql;Host=db" is
        ' read as "Host=db". Math.Min keeps a bare name with no semicolon from overrunning,
        ' leaving an empty string.
        Dim first As String = connectionString.Split(";"c)(0)
        If first.IndexOf("="c) < 0 Then connectionString = connectionString.Substring(Math.Min(first.Length + 1, connectionString.Length))
        ' ODBC is detected after the name is dropped. A Driver= or DSN= start makes the builder
        ' use ODBC rules, so a brace-quoted value such as {p}}w} reads back as p}w.
        Dim isOdbc As Boolean = connectionString.StartsWith("Driver=", StringComparison.OrdinalIgnoreCase) OrElse
            connectionString.StartsWith("DSN=", StringComparison.OrdinalIgnoreCase)
        Dim builder As New DbConnectionStringBuilder(isOdbc)
        ' A malformed connection string makes this assignment throw rather than return Nothing.
        builder.ConnectionString = connectionString
        Dim value As Object = Nothing
        ' Keys are tried in the caller's order, and the first key the builder holds gives the
        ' value, regardless of the case it was written in.
        For Each key As String In keys
            If builder.TryGetValue(key, value) Then Return CStr(value)
        Next
        Return Nothing
    End Function
End Class
