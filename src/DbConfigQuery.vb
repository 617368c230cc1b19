Imports System.Data.Common
Imports System.Text

Friend NotInheritable Class DbConfigQuery

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Caching is on by default; setting CacheEnabled to False through the property also empties
    ''' both dictionaries.
    ''' </summary>
    Private Shared _CacheEnabled As Boolean = True
    ''' <summary>
    ''' Key is the connection string, a space, then the query name; the value is the built query
    ''' text, which can be an empty string when the configuration query returned no usable rows.
    ''' </summary>
    Private Shared QueryCache As New Dictionary(Of String, String)
    ''' <summary>
    ''' Key is the connection string, a space, then a query-list object name (schema.name or just
    ''' name); the value is its list version, such as 20 or 50. Unlike QueryCache, its reads and
    ''' writes don't check _CacheEnabled.
    ''' </summary>
    Private Shared QueryListVersions As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Setting it back to True does not restore anything; the caches refill only as the query
    ''' methods run again.
    ''' </summary>
    Friend Shared Property CacheEnabled As Boolean
        Get
            Return _CacheEnabled
        End Get
        Set(value As Boolean)
            _CacheEnabled = value
            If Not _CacheEnabled Then
                ClearCache()
            End If
        End Set
    End Property

    ''' <summary>
    ''' After this, LoadQueryListVersions queries the server again for every list, because its
    ''' "already loaded" marker entries are gone.
    ''' </summary>
    Friend Shared Sub ClearCache()
        QueryCache.Clear()
        QueryListVersions.Clear()
    End Sub

    ''' <summary>
    ''' Returns True only when caching is on and the key is found. On a hit no database call
    ''' happens, so LastStatus is set to Ok here to report success for the call.
    ''' </summary>
    Private Shared Function GetCacheValue(ByVal connection As DbObjectConnection,
            ByVal queryName As String, ByRef query As String) As Boolean
        If Not _CacheEnabled Then
            Return False
        End If

        ' The key must be built exactly as in SetCacheValue, or lookups will never hit.
        If QueryCache.TryGetValue(connection.DatabaseConnectionString & " " & queryName, query) Then
            DbLastExecuteStatus.LastStatus = DbExecuteStatus.Ok
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Does nothing while caching is off, so each GetQueryFor* call then runs its configuration
    ''' query again.
    ''' </summary>
    Private Shared Sub SetCacheValue(ByVal connection As DbObjectConnection,
                                     ByVal queryName As String, ByVal query As String)
        If Not _CacheEnabled Then
            Return
        End If

        QueryCache(connection.DatabaseConnectionString & " " & queryName) = query
    End Sub

    ''' <summary>
    ''' Reader callback for the GetQueryFor* functions. Column 0 is the schema (may be null), column
    ''' 1 the object name, column 2 the list version. Rows with a null name or version are skipped.
    ''' Names are gathered into one builder per version, and only the builder with the highest
    ''' version is written to the context.
    ''' </summary>
    Private Shared Sub ExecuteConfigQueryDataReader(Of T)(ByVal dataReader As IDataReader, ByRef context As T)
        Dim sql As New StringBuilder
        Dim sql30 As New StringBuilder
        Dim sqlOld As New StringBuilder
        Dim sqlUnion As StringBuilder = sqlOld
        ' Each list version counts its own names, as each gets its own select.
        Dim unionCount As New Dictionary(Of StringBuilder, Integer) From {{sql, 0}, {sql30, 0}, {sqlOld, 0}}
        Do While dataReader.Read
            If Not dataReader.IsDBNull(1) AndAlso Not dataReader.IsDBNull(2) Then
                ' Any version other than 50 or 30 goes to sqlOld, which is later labelled "20".
                Dim sqlQueryListVersion As Integer = CType(dataReader.GetValue(2), Integer)
                If sqlQueryListVersion = 50 Then
                    sqlUnion = sql
                ElseIf sqlQueryListVersion = 30 Then
                    sqlUnion = sql30
                Else
                    sqlUnion = sqlOld
                End If

                ' Counting per builder keeps the union syntax of each version independent of rows
                ' for other versions read in between.
                unionCount(sqlUnion) += 1
                ' The opening text is inserted only when a second name arrives, so one name stays
                ' a bare object such as "dbo.A", while two become "(SELECT * FROM dbo.A" + newline
                ' + " UNION ALL SELECT * FROM dbo.B".
                If unionCount(sqlUnion) = 2 Then
                    sqlUnion.Insert(0, "(SELECT * FROM ")
                End If
                If unionCount(sqlUnion) > 1 Then
                    sqlUnion.Append(vbNewLine)
                    sqlUnion.Append(" UNION ALL SELECT * FROM ")
                End If
                ' A null schema gives the bare name; otherwise the result is "schema.name".
                If dataReader.IsDBNull(0) Then
                    sqlUnion.AppendFormat("{0}", dataReader.GetValue(1))
                Else
                    sqlUnion.AppendFormat("{0}.{1}", dataReader.GetValue(0), dataReader.GetValue(1))
                End If
            End If
        Loop
        ' The context is the caller's boxed StringBuilder; the result is written into it as a
        ' three-character version prefix plus the body, e.g. "50 dbo.A".
        With CType(CObj(context), StringBuilder)
            .Clear()
            If sql.Length > 0 Then
                .Append("50 ")
                .Append(sql.ToString)
            ElseIf sql30.Length > 0 Then
                .Append("30 ")
                .Append(sql30.ToString)
            ElseIf sqlOld.Length > 0 Then
                .Append("20 ")
                .Append(sqlOld.ToString)
            Else
                ' No usable rows: the context is left empty, which callers see as length 0.
                Exit Sub
            End If
            ' Index 3 is the first character after the "50 " prefix; a "(" there means a union was
            ' started, so the closing parenthesis is added. Example: "30 (SELECT * FROM a" +
            ' newline + " UNION ALL SELECT * FROM b)".
            If .Length > 3 AndAlso .Chars(3) = "(" Then
                .Append(")")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns False only when running the configuration query fails. With no templates or an empty
    ''' configuration query it returns True with query Nothing; those outcomes are not cached.
    ''' </summary>
    Friend Shared Function GetQueryForObjectTranslation(
            ByVal connection As DbObjectConnection, ByRef query As String) As Boolean
        If GetCacheValue(connection, "GetQueryForObjectTranslation", query) Then
            Return True
        End If

        ' GetCacheValue can leave query untouched when caching is off, so it is reset here for the
        ' early returns below.
        query = Nothing
        If connection.Provider.Server.Queries Is Nothing Then
            Return True
        End If
        Dim queryConfig As String = connection.Provider.Server.Queries.GetQueryForObjectTranslation()
        If String.IsNullOrEmpty(queryConfig) Then
            Return True
        End If

        Dim sql As New StringBuilder
        If Not DbSqlConnect.DbExecuteReader(Of Object) _
                (connection.DatabaseProvider, connection.DatabaseConnectionString, queryConfig,
                 AddressOf ExecuteConfigQueryDataReader(Of Object), CObj(sql)) Then
            Return False
        End If

        ' Any non-empty result is at least four characters ("20 x"), so this drops the version
        ' prefix; the version itself is not used for object translation.
        If sql.Length > 3 Then
            sql.Remove(0, 3)
        End If
        ' Only the union form contains "SELECT * FROM", so a single name stays a bare object name
        ' while a union gets these explicit columns in each branch.
        sql.Replace("SELECT * FROM",
            "SELECT TABLE_SCHEMA, TABLE_NAME, LANGUAGE_NAME, TRANSLATED_NAME, TRANSLATED_DESC, " &
            "TRANSLATED_COMMENT FROM")
        query = sql.ToString
        SetCacheValue(connection, "GetQueryForObjectTranslation", query)
        Return True
    End Function

    ''' <summary>
    ''' Same flow as GetQueryForObjectTranslation, with the column list for column translations.
    ''' </summary>
    Friend Shared Function GetQueryForColumnTranslation(
            ByVal connection As DbObjectConnection, ByRef query As String) As Boolean
        If GetCacheValue(connection, "GetQueryForColumnTranslation", query) Then
            Return True
        End If

        query = Nothing
        If connection.Provider.Server.Queries Is Nothing Then
            Return True
        End If
        Dim queryConfig As String = connection.Provider.Server.Queries.GetQueryForColumnTranslation()
        If String.IsNullOrEmpty(queryConfig) Then
            Return True
        End If

        Dim sql As New StringBuilder
        If Not DbSqlConnect.DbExecuteReader(Of Object) _
                (connection.DatabaseProvider, connection.DatabaseConnectionString, queryConfig,
                 AddressOf ExecuteConfigQueryDataReader(Of Object), CObj(sql)) Then
            Return False
        End If

        If sql.Length > 3 Then
            sql.Remove(0, 3)
        End If
        sql.Replace("SELECT * FROM",
            "SELECT TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, LANGUAGE_NAME, TRANSLATED_NAME, " &
            "TRANSLATED_DESC FROM")
        query = sql.ToString
        SetCacheValue(connection, "GetQueryForColumnTranslation", query)
        Return True
    End Function

    ''' <summary>
    ''' Cached under "GetQueryForEventHandlersSorted", not the method name. Unlike the translation
    ''' queries, the version prefix stays in the result, the same "50 "/"30 "/"20 " form that
    ''' GetHandlers reads from its eventHandlersObject argument.
    ''' </summary>
    Friend Shared Function GetQueryForEventHandlers(
            ByVal connection As DbObjectConnection, ByRef query As String) As Boolean
        If GetCacheValue(connection, "GetQueryForEventHandlersSorted", query) Then
            Return True
        End If

        query = Nothing
        If connection.Provider.Server.Queries Is Nothing Then
            Return True
        End If
        Dim queryConfig As String = connection.Provider.Server.Queries.GetQueryForEventHandlers()
        If String.IsNullOrEmpty(queryConfig) Then
            Return True
        End If

        Dim sql As New StringBuilder
        If Not DbSqlConnect.DbExecuteReader(Of Object) _
                (connection.DatabaseProvider, connection.DatabaseConnectionString, queryConfig,
                 AddressOf ExecuteConfigQueryDataReader(Of Object), CObj(sql)) Then
            Return False
        End If

        If sql.Length > 3 Then
            ' The first two characters are the version written by ExecuteConfigQueryDataReader.
            ' Version 50 lists add HANDLER_CODE, 30 drops it, and 20 uses a six-column list
            ' without HANDLER_SCHEMA, HANDLER_TYPE or MENU_ORDER.
            Dim queryListVersion As String = sql.Chars(0) & sql.Chars(1)
            If queryListVersion = "50" Then
                sql.Replace("SELECT * FROM",
                    "SELECT TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, EVENT_NAME, " &
                    "HANDLER_SCHEMA, HANDLER_NAME, HANDLER_TYPE, HANDLER_CODE, TARGET_WORKSHEET, " &
                    "MENU_ORDER, EDIT_PARAMETERS FROM")
            ElseIf queryListVersion = "30" Then
                sql.Replace("SELECT * FROM",
                    "SELECT TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, EVENT_NAME, " &
                    "HANDLER_SCHEMA, HANDLER_NAME, HANDLER_TYPE, TARGET_WORKSHEET, " &
                    "MENU_ORDER, EDIT_PARAMETERS FROM")
            ElseIf queryListVersion = "20" Then
                sql.Replace("SELECT * FROM",
                    "SELECT TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, EVENT_NAME, " &
                    "HANDLER_NAME, TARGET_WORKSHEET FROM")
            End If
        End If
        query = sql.ToString
        SetCacheValue(connection, "GetQueryForEventHandlersSorted", query)
        Return True
    End Function

    ''' <summary>
    ''' Like GetQueryForEventHandlers, the version prefix is kept so that readers such as GetFields
    ''' and GetParameters can split it off again.
    ''' </summary>
    Friend Shared Function GetQueryForParameterValues(
            ByVal connection As DbObjectConnection, ByRef query As String) As Boolean
        If GetCacheValue(connection, "GetQueryForParameterValues", query) Then
            Return True
        End If

        query = Nothing
        If connection.Provider.Server.Queries Is Nothing Then
            Return True
        End If
        Dim queryConfig As String = connection.Provider.Server.Queries.GetQueryForParameterValues()
        If String.IsNullOrEmpty(queryConfig) Then
            Return True
        End If

        Dim sql As New StringBuilder
        If Not DbSqlConnect.DbExecuteReader(Of Object) _
                (connection.DatabaseProvider, connection.DatabaseConnectionString, queryConfig,
                 AddressOf ExecuteConfigQueryDataReader(Of Object), CObj(sql)) Then
            Return False
        End If

        If sql.Length > 3 Then
            ' Only versions 50 and 20 get an explicit column list; a version 30 result keeps
            ' "SELECT * FROM". Version 20 names the routine by SPECIFIC_SCHEMA and SPECIFIC_NAME
            ' instead of TABLE_SCHEMA and TABLE_NAME.
            Dim queryListVersion As String = sql.Chars(0) & sql.Chars(1)
            If queryListVersion = "50" Then
                sql.Replace("SELECT * FROM",
                    "SELECT TABLE_SCHEMA, TABLE_NAME, PARAMETER_NAME, " &
                    "SELECT_SCHEMA, SELECT_NAME, SELECT_TYPE, SELECT_CODE FROM")
            ElseIf queryListVersion = "20" Then
                sql.Replace("SELECT * FROM",
                    "SELECT SPECIFIC_SCHEMA, SPECIFIC_NAME, PARAMETER_NAME, " &
                    "SELECT_SCHEMA, SELECT_NAME, SELECT_TYPE FROM")
            End If
        End If
        query = sql.ToString
        SetCacheValue(connection, "GetQueryForParameterValues", query)
        Return True
    End Function

    ''' <summary>
    ''' Same flow as the translation queries: the prefix is dropped and a union selects the schema,
    ''' name and format XML columns.
    ''' </summary>
    Friend Shared Function GetQueryForObjectFormats(
            ByVal connection As DbObjectConnection, ByRef query As String) As Boolean
        If GetCacheValue(connection, "GetQueryForObjectFormats", query) Then
            Return True
        End If

        query = Nothing
        If connection.Provider.Server.Queries Is Nothing Then
            Return True
        End If
        Dim queryConfig As String = connection.Provider.Server.Queries.GetQueryForObjectFormats()
        If String.IsNullOrEmpty(queryConfig) Then
            Return True
        End If

        Dim sql As New StringBuilder
        If Not DbSqlConnect.DbExecuteReader(Of Object) _
                (connection.DatabaseProvider, connection.DatabaseConnectionString, queryConfig,
                 AddressOf ExecuteConfigQueryDataReader(Of Object), CObj(sql)) Then
            Return False
        End If

        If sql.Length > 3 Then
            sql.Remove(0, 3)
        End If
        sql.Replace("SELECT * FROM",
            "SELECT TABLE_SCHEMA, TABLE_NAME, TABLE_EXCEL_FORMAT_XML FROM")
        query = sql.ToString
        SetCacheValue(connection, "GetQueryForObjectFormats", query)
        Return True
    End Function

    ''' <summary>
    ''' Only the prefix is removed; no column list is substituted, so a union keeps "SELECT * FROM".
    ''' </summary>
    Friend Shared Function GetQueryForObjectFormatUpdate(
            ByVal connection As DbObjectConnection, ByRef query As String) As Boolean
        If GetCacheValue(connection, "GetQueryForObjectFormatUpdate", query) Then
            Return True
        End If

        query = Nothing
        If connection.Provider.Server.Queries Is Nothing Then
            Return True
        End If
        Dim queryConfig As String = connection.Provider.Server.Queries.GetQueryForObjectFormatUpdate()
        If String.IsNullOrEmpty(queryConfig) Then
            Return True
        End If

        Dim sql As New StringBuilder
        If Not DbSqlConnect.DbExecuteReader(Of Object) _
                (connection.DatabaseProvider, connection.DatabaseConnectionString, queryConfig,
                 AddressOf ExecuteConfigQueryDataReader(Of Object), CObj(sql)) Then
            Return False
        End If

        If sql.Length > 3 Then
            sql.Remove(0, 3)
        End If
        query = sql.ToString
        SetCacheValue(connection, "GetQueryForObjectFormatUpdate", query)
        Return True
    End Function

    ''' <summary>
    ''' Reader callback for LoadQueryListVersions. The context is the connection string, and each
    ''' row stores its version under that string plus " " plus "schema.name" or just the name. A
    ''' later row with the same name overwrites an earlier one.
    ''' </summary>
    Private Shared Sub ExecuteConfigQueryListDataReader(Of T)(ByVal dataReader As IDataReader, ByRef context As T)
        Dim connectionKey As String = CType(CObj(context), String)
        Do While dataReader.Read
            If Not dataReader.IsDBNull(1) AndAlso Not dataReader.IsDBNull(2) Then
                Dim queryListObjectName As String
                If dataReader.IsDBNull(0) Then
                    queryListObjectName = CType(dataReader.GetValue(1), String)
                Else
                    queryListObjectName = CType(dataReader.GetValue(0), String) & "." & CType(dataReader.GetValue(1), String)
                End If
                QueryListVersions(connectionKey & " " & queryListObjectName) = CType(dataReader.GetValue(2), Integer)
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Null, empty or "(Default)" in any letter case all mean the default list, which needs no
    ''' version lookup.
    ''' </summary>
    Private Shared Function IsDefaultQueryList(ByVal queryList As String) As Boolean
        Return String.IsNullOrEmpty(queryList) OrElse
            String.Equals(queryList, "(Default)", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Runs the query-list configuration query at most once per connection string and list. A
    ''' marker entry with version 20 is written before querying, so later calls return True at once
    ''' even if the query failed or found nothing. If a returned row names the same list, its real
    ''' version replaces the marker.
    ''' </summary>
    Friend Shared Function LoadQueryListVersions(ByVal connection As DbObjectConnection,
                                                 ByVal queryList As String) As Boolean
        If IsDefaultQueryList(queryList) Then
            Return True
        End If

        If QueryListVersions.ContainsKey(connection.DatabaseConnectionString & " " & queryList) Then
            Return True
        Else
            QueryListVersions(connection.DatabaseConnectionString & " " & queryList) = 20
        End If

        Dim queryConfig As String = connection.Provider.Server.Queries.GetQueryForQueryList()
        If String.IsNullOrEmpty(queryConfig) Then
            Return True
        End If

        ' Passed boxed as Object to match the callback's generic context parameter.
        Dim context As Object = connection.DatabaseConnectionString
        If Not DbSqlConnect.DbExecuteReader(Of Object) _
                (connection.DatabaseProvider, connection.DatabaseConnectionString, queryConfig,
                 AddressOf ExecuteConfigQueryListDataReader(Of Object), context) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when the server has no query templates.
    ''' </summary>
    Friend Shared Function GetDatabaseName(ByVal connection As DbObjectConnection) As String
        If connection.Provider.Server.Queries Is Nothing Then
            Return Nothing
        End If
        Return connection.Provider.Server.Queries.GetDatabaseName()
    End Function

    Friend Shared Function GetDatabases(ByVal connection As DbObjectConnection) As String
        If connection.Provider.Server.Queries Is Nothing Then
            Return Nothing
        End If

        ' SQL Server connections flagged as Azure use a query from the resources instead of the
        ' server template.
        If connection.Provider.Server.ServerType = DbServerType.SqlServer AndAlso connection.IsSqlAzure Then
            Return My.Resources.ServerQueries.SqlGetDatabasesAzure
        End If

        Return connection.Provider.Server.Queries.GetDatabases()
    End Function

    ''' <summary>
    ''' Overload for callers that hold only the templates; it has no Azure special case.
    ''' </summary>
    Friend Shared Function GetDatabases(ByVal queries As IDbServerQueries) As String
        If queries Is Nothing Then
            Return Nothing
        End If
        Return queries.GetDatabases()
    End Function

    Friend Shared Function GetSchemasCanCreateTable(ByVal connection As DbObjectConnection) As String
        If connection.Provider.Server.Queries Is Nothing Then
            Return Nothing
        End If
        Return connection.Provider.Server.Queries.GetSchemasCanCreateTable()
    End Function

    ''' <summary>
    ''' The translated template is used only when both the translation object and the language are
    ''' given, filling {0} with the translation object and {1} with the language.
    ''' </summary>
    Friend Shared Function GetQueryForQueryList(ByVal connection As DbObjectConnection,
                                         ByVal objectTranslationObject As String,
                                         ByVal languageName As String) As String
        If connection.Provider.Server.Queries Is Nothing Then
            Return Nothing
        End If

        If Not String.IsNullOrEmpty(objectTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            Dim query As String = connection.Provider.Server.Queries.GetQueryForQueryListTranslated()
            If String.IsNullOrEmpty(query) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, query,
                objectTranslationObject, languageName)
        End If

        Return connection.Provider.Server.Queries.GetQueryForQueryList()
    End Function

    ''' <summary>
    ''' Four cases are tried in order: user list with translation, default list with translation,
    ''' user list without translation, and default list without translation. Example: list "dbo.L"
    ''' recorded as version 50 with language "en" uses GetObjectsUserTranslated50 with {0} the
    ''' canonical list object, {1} the translation object and {2} "en".
    ''' </summary>
    Friend Shared Function GetObjects(ByVal connection As DbObjectConnection,
                              ByVal queryListObject As String,
                              ByVal objectTranslationObject As String,
                              ByVal languageName As String) As String
        Dim sql As String
        Dim queryListVersion As Integer = 20
        Dim isDefaultQueryListObject As Boolean = IsDefaultQueryList(queryListObject)

        If Not isDefaultQueryListObject And
                Not String.IsNullOrEmpty(objectTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            ' On a miss TryGetValue sets queryListVersion to 0, so any list not recorded as 50,
            ' including one never loaded, gets the version 20 template.
            If QueryListVersions.TryGetValue(connection.DatabaseConnectionString & " " & queryListObject, queryListVersion) AndAlso queryListVersion = 50 Then
                sql = connection.Provider.Server.Queries.GetObjectsUserTranslated50()
            Else
                sql = connection.Provider.Server.Queries.GetObjectsUserTranslated20()
            End If
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                connection.Provider.Server.GetCanonicObject(queryListObject),
                objectTranslationObject, languageName)
        End If
        ' Reached with translation settings only when the list is the default one, since the
        ' branch above handles user lists.
        If Not String.IsNullOrEmpty(objectTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            sql = connection.Provider.Server.Queries.GetObjectsDefaultTranslated()
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                objectTranslationObject, languageName)
        End If

        If Not isDefaultQueryListObject Then
            If QueryListVersions.TryGetValue(connection.DatabaseConnectionString & " " & queryListObject, queryListVersion) AndAlso queryListVersion = 50 Then
                sql = connection.Provider.Server.Queries.GetObjectsUser50()
            Else
                sql = connection.Provider.Server.Queries.GetObjectsUser20()
            End If
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                connection.Provider.Server.GetCanonicObject(queryListObject))
        End If

        sql = connection.Provider.Server.Queries.GetObjectsDefault()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If
        ' Even with no arguments, String.Format still turns doubled braces in the template into
        ' single ones, so the template must not contain numbered placeholders.
        Return String.Format(Globalization.CultureInfo.InvariantCulture, sql)
    End Function

    ''' <summary>
    ''' Same case order and version choice as GetObjects, with schema and name as the last two
    ''' arguments: {3}/{4} for user translated, {2}/{3} for default translated, {1}/{2} for user and
    ''' {0}/{1} for default.
    ''' </summary>
    Friend Shared Function GetObjectMetaInfo(ByVal connection As DbObjectConnection,
            ByVal queryListObject As String,
            ByVal objectTranslationObject As String,
            ByVal languageName As String,
            ByVal schema As String, ByVal name As String) As String
        Dim sql As String
        Dim queryListVersion As Integer = 20
        Dim isDefaultQueryListObject As Boolean = IsDefaultQueryList(queryListObject)

        If Not isDefaultQueryListObject And
                Not String.IsNullOrEmpty(objectTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            If QueryListVersions.TryGetValue(connection.DatabaseConnectionString & " " & queryListObject, queryListVersion) AndAlso queryListVersion = 50 Then
                sql = connection.Provider.Server.Queries.GetObjectsWhereUserTranslated50()
            Else
                sql = connection.Provider.Server.Queries.GetObjectsWhereUserTranslated20()
            End If
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                connection.Provider.Server.GetCanonicObject(queryListObject),
                objectTranslationObject, languageName,
                schema, name)
        End If
        If Not String.IsNullOrEmpty(objectTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            sql = connection.Provider.Server.Queries.GetObjectsWhereDefaultTranslated()
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                objectTranslationObject, languageName,
                schema, name)
        End If

        If Not isDefaultQueryListObject Then
            If QueryListVersions.TryGetValue(connection.DatabaseConnectionString & " " & queryListObject, queryListVersion) AndAlso queryListVersion = 50 Then
                sql = connection.Provider.Server.Queries.GetObjectsWhereUser50()
            Else
                sql = connection.Provider.Server.Queries.GetObjectsWhereUser20()
            End If
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                connection.Provider.Server.GetCanonicObject(queryListObject),
                schema, name)
        End If

        sql = connection.Provider.Server.Queries.GetObjectsWhereDefault()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
            schema, name)
    End Function

    ''' <summary>
    ''' Resolves the connection's templates and defers to the overload below.
    ''' </summary>
    Friend Shared Function GetFields(ByVal connection As DbObjectConnection,
                              ByVal schema As String, ByVal name As String,
                              ByVal columnTranslationObject As String,
                              ByVal languageName As String,
                              ByVal valueQueryObject As String) As String
        Return GetFields(connection.Provider.Server.Queries,
            schema, name, columnTranslationObject, languageName, valueQueryObject)
    End Function

    ''' <summary>
    ''' valueQueryObject carries a version prefix: its first two characters choose the template and
    ''' Substring(3) is the text after it. For "50 dbo.V" the version is "50" and {4} (or {2}
    ''' untranslated) becomes "dbo.V". A non-empty value shorter than three characters makes
    ''' Substring throw.
    ''' </summary>
    Friend Shared Function GetFields(ByVal queries As IDbServerQueries,
                              ByVal schema As String, ByVal name As String,
                              ByVal columnTranslationObject As String,
                              ByVal languageName As String,
                              ByVal valueQueryObject As String) As String
        Dim sql As String
        If Not String.IsNullOrEmpty(valueQueryObject) And
                Not String.IsNullOrEmpty(columnTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            sql = Nothing
            ' A prefix other than "50" or "20", such as "30", leaves sql Nothing, and the method
            ' returns Nothing.
            Dim queryListVersion As String = valueQueryObject.Substring(0, 2)
            If queryListVersion = "50" Then
                sql = queries.GetFieldsWithValuesQueryTranslated50()
            ElseIf queryListVersion = "20" Then
                sql = queries.GetFieldsWithValuesQueryTranslated20()
            End If
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                schema, name, columnTranslationObject, languageName,
                valueQueryObject.Substring(3))
        End If
        ' Used when there is no value query but translation settings are present: {2} is the
        ' translation object and {3} the language.
        If Not String.IsNullOrEmpty(columnTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            sql = queries.GetFieldsTranslated()
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                schema, name, columnTranslationObject, languageName)
        End If

        If Not String.IsNullOrEmpty(valueQueryObject) Then
            sql = Nothing
            Dim queryListVersion As String = valueQueryObject.Substring(0, 2)
            If queryListVersion = "50" Then
                sql = queries.GetFieldsWithValuesQuery50()
            ElseIf queryListVersion = "20" Then
                sql = queries.GetFieldsWithValuesQuery20()
            End If
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                schema, name, valueQueryObject.Substring(3))
        End If

        ' Untranslated and without a value query: only schema and name are filled.
        sql = queries.GetFields()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
            schema, name)
    End Function

    ''' <summary>
    ''' Returns String.Empty when the translation object or language is missing, whereas a missing
    ''' template yields Nothing.
    ''' </summary>
    Friend Shared Function GetProcedureFields(ByVal connection As DbObjectConnection,
                                               ByVal schema As String, ByVal name As String,
                                               ByVal columnTranslationObject As String,
                                               ByVal languageName As String) As String
        If String.IsNullOrEmpty(columnTranslationObject) Or String.IsNullOrEmpty(languageName) Then
            Return String.Empty
        End If

        Dim sql As String = connection.Provider.Server.Queries.GetProcedureFieldsTranslated()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
            schema, name, columnTranslationObject, languageName)
    End Function

    ''' <summary>
    ''' Same layering and prefix handling as GetFields, with informationSchemaObject always filled
    ''' as the last argument: {5}, {4}, {3} or {2} depending on the case.
    ''' </summary>
    Friend Shared Function GetParameters(ByVal connection As DbObjectConnection,
                                  ByVal schema As String, ByVal name As String,
                                  ByVal columnTranslationObject As String,
                                  ByVal languageName As String,
                                  ByVal valueQueryObject As String,
                                  ByVal informationSchemaObject As String) As String
        ' Starts as Nothing so that a prefix other than "50" or "20" falls through to the Nothing
        ' return.
        Dim sql As String = Nothing
        If Not String.IsNullOrEmpty(valueQueryObject) And
                Not String.IsNullOrEmpty(columnTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            Dim queryListVersion As String = valueQueryObject.Substring(0, 2)
            If queryListVersion = "50" Then
                sql = connection.Provider.Server.Queries.GetParametersWithValuesQueryTranslated50()
            ElseIf queryListVersion = "20" Then
                sql = connection.Provider.Server.Queries.GetParametersWithValuesQueryTranslated20()
            End If
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                schema, name, columnTranslationObject, languageName,
                valueQueryObject.Substring(3), informationSchemaObject)
        End If
        If Not String.IsNullOrEmpty(columnTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            sql = connection.Provider.Server.Queries.GetParametersTranslated()
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                schema, name, columnTranslationObject, languageName, informationSchemaObject)
        End If

        If Not String.IsNullOrEmpty(valueQueryObject) Then
            Dim queryListVersion As String = valueQueryObject.Substring(0, 2)
            If queryListVersion = "50" Then
                sql = connection.Provider.Server.Queries.GetParametersWithValuesQuery50()
            ElseIf queryListVersion = "20" Then
                sql = connection.Provider.Server.Queries.GetParametersWithValuesQuery20()
            End If
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                schema, name, valueQueryObject.Substring(3), informationSchemaObject)
        End If

        sql = connection.Provider.Server.Queries.GetParameters()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
            schema, name, informationSchemaObject)
    End Function

    ''' <summary>
    ''' Fills {0} with the schema and {1} with the name.
    ''' </summary>
    Friend Shared Function GetParamList(ByVal connection As DbObjectConnection,
                                        ByVal schema As String, ByVal name As String) As String
        Dim sql As String = connection.Provider.Server.Queries.GetParamList()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture, sql, schema, name)
    End Function

    ''' <summary>
    ''' Returns Nothing without an event-handlers object. Its first two characters choose the 50, 30
    ''' or 20 template, and the text after the prefix fills {0}, ahead of schema {1} and name {2};
    ''' the translated variant adds the translation object as {3} and the language as {4}.
    ''' </summary>
    Friend Shared Function GetHandlers(ByVal connection As DbObjectConnection,
                                ByVal schema As String, ByVal name As String,
                                ByVal objectTranslationObject As String,
                                ByVal languageName As String,
                                ByVal eventHandlersObject As String) As String
        If String.IsNullOrEmpty(eventHandlersObject) Then
            Return Nothing
        End If

        If Not String.IsNullOrEmpty(objectTranslationObject) And
                Not String.IsNullOrEmpty(languageName) Then
            Dim sql As String = Nothing
            Dim queryListVersion As String = eventHandlersObject.Substring(0, 2)
            If queryListVersion = "50" Then
                sql = connection.Provider.Server.Queries.GetHandlersTranslated50()
            ElseIf queryListVersion = "30" Then
                sql = connection.Provider.Server.Queries.GetHandlersTranslated30()
            ElseIf queryListVersion = "20" Then
                sql = connection.Provider.Server.Queries.GetHandlersTranslated20()
            End If
            If String.IsNullOrEmpty(sql) Then
                Return Nothing
            End If
            Return String.Format(Globalization.CultureInfo.InvariantCulture, sql,
                eventHandlersObject.Substring(3), schema, name,
                objectTranslationObject, languageName)
        End If

        ' Untranslated path: any other prefix leaves sqlDefault Nothing, so the method returns
        ' Nothing.
        Dim sqlDefault As String = Nothing
        Dim queryListVersionDefault As String = eventHandlersObject.Substring(0, 2)
        If queryListVersionDefault = "50" Then
            sqlDefault = connection.Provider.Server.Queries.GetHandlers50()
        ElseIf queryListVersionDefault = "30" Then
            sqlDefault = connection.Provider.Server.Queries.GetHandlers30()
        ElseIf queryListVersionDefault = "20" Then
            sqlDefault = connection.Provider.Server.Queries.GetHandlers20()
        End If
        If String.IsNullOrEmpty(sqlDefault) Then
            Return Nothing
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture, sqlDefault,
            eventHandlersObject.Substring(3), schema, name)
    End Function

    ''' <summary>
    ''' Fills {0} with the object-formats object.
    ''' </summary>
    Friend Shared Function GetObjectFormatList(ByVal connection As DbObjectConnection,
                                        ByVal objectFormatsObject As String) As String
        Dim sql As String = connection.Provider.Server.Queries.GetObjectFormatList()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture, sql, objectFormatsObject)
    End Function

    ''' <summary>
    ''' Fills {0} with the object-formats object, {1} with the schema and {2} with the name.
    ''' </summary>
    Friend Shared Function GetObjectFormat(ByVal connection As DbObjectConnection,
                                  ByVal objectFormatsObject As String,
                                  ByVal schema As String, ByVal name As String) As String
        Dim sql As String = connection.Provider.Server.Queries.GetObjectFormat()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture, sql, objectFormatsObject, schema, name)
    End Function

    ''' <summary>
    ''' Returns Nothing when the server has no templates or no save template.
    ''' </summary>
    Friend Shared Function SaveObjectFormat(ByVal connection As DbObjectConnection,
                                  ByVal setFormatObject As String,
                                  ByVal schema As String, ByVal name As String,
                                  ByVal xml As String) As String
        If connection.Provider.Server.Queries Is Nothing Then
            Return Nothing
        End If

        Dim sql As String = connection.Provider.Server.Queries.SaveObjectFormat()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If

        ' The XML is turned into an SQL value by the server's data-type rules before it is placed
        ' into {3}.
        Dim xmlQuoted As String = connection.Provider.Server.DataTypes.ExcelValueToSqlValueByType(xml)
        Return String.Format(Globalization.CultureInfo.InvariantCulture,
                sql, setFormatObject, schema, name, xmlQuoted)
    End Function

    ''' <summary>
    ''' Takes the server directly rather than a connection; {0} is the query object, {1} the field
    ''' name and {2} the row limit, formatted with the invariant culture.
    ''' </summary>
    Friend Shared Function GetFieldValues(ByVal server As DbServer,
                                   ByVal queryObject As String, ByVal fieldName As String,
                                   ByVal limit As Integer) As String
        Dim sql As String = server.Queries.GetFieldValues()
        If String.IsNullOrEmpty(sql) Then
            Return Nothing
        End If
        Return String.Format(Globalization.CultureInfo.InvariantCulture,
            sql, queryObject, fieldName, limit)
    End Function

End Class
