''' <summary>
''' Loads data and database metadata for a DataLoader by running SQL through DbSqlConnect against
''' the provider and connection string of the inherited Connection, and saves table formats the same
''' way. Most loads follow one pattern: DbConfigQuery builds the SQL, DbSqlConnect.DbExecuteReader
''' runs it, and a reader callback here fills a context object such as a target collection,
''' DataTable or info object. After a failed run the code inspects DbLastExecuteStatus right away,
''' and SqlError or NoPermission usually leads to a retry with the translation and language
''' arguments removed. The inherited ObjectTranslationObject, ColumnTranslationObject,
''' ValueQueryObject and DataLanguage values are shared state: the Load*Translation and
''' LoadValueQueryObject methods fill them, later loads feed them into the query builders, and
''' LoadQueryLists can clear both translations. Object types flagged as HTTP or text are handed to
''' separate loaders that share this Connection.
''' </summary>
Public Class DatabaseLoader
  Inherits DataLoader

  ''' <summary>
  ''' Friend, so only code in the same assembly can create this loader; it does nothing beyond the
  ''' base constructor.
  ''' </summary>
  Friend Sub New()
    MyBase.New
  End Sub

  Public Overrides Property KeepConnectionOpened() As Boolean
    Get
      ' The flag is held by DbSqlConnect rather than by this loader, so reads and writes here go
      ' straight to whatever DbSqlConnect holds.
      Return DbSqlConnect.KeepConnectionOpened
    End Get
    Set(value As Boolean)
      DbSqlConnect.KeepConnectionOpened = value
    End Set
  End Property

  Public Overrides Function ExecuteNonQuery(ByVal commandText As String, infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
    ' The info message handler is passed through unchanged, so messages raised during execution
    ' reach the caller's handler while DbSqlConnect runs the command.
    Return DbSqlConnect.DbExecuteNonQuery(Connection.DatabaseProvider, Connection.DatabaseConnectionString, commandText, infoMessageHandler)
  End Function

  Public Overrides Function ExecuteBatchCommands(batchCommands As IList(Of DbBatchCommand)) As Boolean
    Return DbSqlConnect.DbExecuteBatchCommands(Connection.DatabaseProvider, Connection.DatabaseConnectionString, batchCommands)
  End Function

  ''' <summary>
  ''' dataArray is only assigned on success; on a failed database read it keeps whatever the caller
  ''' passed in.
  ''' </summary>
  Public Overrides Function LoadDataToArray(ByVal commandText As String, objectType As DbObjectType, ByRef dataArray As Object(,)) As Boolean
    If commandText Is Nothing Then Throw New System.ArgumentNullException("commandText")
    If objectType Is Nothing Then Throw New System.ArgumentNullException("objectType")
    Dim context As Object
    ' HTTP and text object types are not read from the database: a new loader of the matching kind
    ' gets this Connection and its result is returned unchanged.
    If objectType.IsHttp Then
      Dim loader As DataLoader = DataLoader.CreateHttpLoader()
      loader.Connection = Connection
      Return loader.LoadDataToArray(commandText, objectType, dataArray)
    ElseIf objectType.IsText Then
      Dim loader As DataLoader = DataLoader.CreateTextLoader()
      loader.Connection = Connection
      Return loader.LoadDataToArray(commandText, objectType, dataArray)
    End If
    context = Nothing
    ' context is a local variable passed ByRef, so the array the callback assigns to it comes back
    ' here, where it is cast to a two-dimensional Object array.
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, commandText, AddressOf DbDataReaders.DbDataReaderToArrayWithRowNumbers(Of Object), context) Then
      Return False
    End If
    dataArray = CType(context, Object(,))
    Return True
  End Function

  Public Overrides Function LoadDataToDataTable(ByVal commandText As String, objectType As DbObjectType, ByVal dt As DataTable) As Boolean
    If commandText Is Nothing Then Throw New System.ArgumentNullException("commandText")
    If objectType Is Nothing Then Throw New System.ArgumentNullException("objectType")
    If dt Is Nothing Then Throw New System.ArgumentNullException("dt")
    If objectType.IsHttp Then
      With DataLoader.CreateHttpLoader()
        .Connection = Connection
        Return .LoadDataToDataTable(commandText, objectType, dt)
      End With
    ElseIf objectType.IsText Then
      With DataLoader.CreateTextLoader()
        .Connection = Connection
        Return .LoadDataToDataTable(commandText, objectType, dt)
      End With
    End If
    ' CObj(dt) is an expression, so no ByRef copy-back can happen; the rows still reach the caller
    ' because the callback fills the same DataTable instance it was given.
    Return DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, commandText, AddressOf DbDataReaders.DbDataReaderToDataTable(Of Object), CObj(dt))
  End Function

  Public Overrides Function LoadDataByAction(ByVal commandText As String, objectType As DbObjectType, ByVal action As Action(Of System.Data.IDataReader)) As Boolean
    If commandText Is Nothing Then Throw New System.ArgumentNullException("commandText")
    If objectType Is Nothing Then Throw New System.ArgumentNullException("objectType")
    If action Is Nothing Then Throw New System.ArgumentNullException("action")
    ' Unlike the two methods above, objectType is only checked for Nothing and does not choose a
    ' loader; the command always runs against the database, and the action receives the reader
    ' through DbDataReaderByAction.
    Return DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, commandText, AddressOf DbDataReaders.DbDataReaderByAction(Of Object), CObj(action))
  End Function

  Public Overrides Function LoadQueryLists(Of T As IDbQueryListInfo)(ByVal queryList As ICollection(Of T)) As Boolean
    ' The object translation query must be loaded first because ObjectTranslationObject is fed
    ' into the query-list query built below.
    If Not LoadObjectTranslation() Then Return False

    Dim query As String = DbConfigQuery.GetQueryForQueryList(Connection, ObjectTranslationObject, DataLanguage)
    ' No query for this server means nothing to load, which counts as success with queryList left
    ' as it was.
    If String.IsNullOrEmpty(query) Then Return True
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderQueryList(Of Object), CObj(queryList)) Then
      ' Only SqlError and NoPermission lead to a retry; any other failure status ends the load
      ' with False.
      If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError OrElse DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission Then
        If DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission Then
          ' On NoPermission both translation objects are cleared, so later loads such as
          ' LoadFields and LoadObjectInfo also stop passing them to their query builders.
          ObjectTranslationObject = Nothing
          ColumnTranslationObject = Nothing
        End If
        query = DbConfigQuery.GetQueryForQueryList(Connection, Nothing, Nothing)
        ' The retry runs without translation and language. A second failure still counts as
        ' success when its status is SqlError, so the caller gets True with whatever rows were
        ' read.
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderQueryList(Of Object), CObj(queryList)) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
      Else
        Return False
      End If
    End If
    Return True
  End Function

  Public Overrides Function LoadObjects(Of T As IDbObjectInfo)(ByVal queryList As String, ByVal objectList As ICollection(Of T)) As Boolean
    Dim objectTranslationQuery As String = Nothing

    ' Failing to get the translation query is tolerated when the status is SqlError or
    ' NoPermission; the load then goes on with objectTranslationQuery as the call left it, Nothing
    ' unless it was set.
    If Not DbConfigQuery.GetQueryForObjectTranslation(Connection, objectTranslationQuery) AndAlso (DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.NoPermission) Then Return False
    ' LoadQueryListVersions runs before GetObjects builds its query, and its failure ends the
    ' load.
    If Not DbConfigQuery.LoadQueryListVersions(Connection, queryList) Then Return False
    Dim query As String = DbConfigQuery.GetObjects(Connection, queryList, objectTranslationQuery, DataLanguage)
    ' ExecuteDataReaderObjects appends only one item per object id, so duplicate rows from the
    ' query do not reach objectList.
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderObjects(Of Object), CObj(objectList)) Then
      If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError OrElse DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission Then
        ' Same fallback as in LoadQueryLists: rebuild without translation and language, and treat
        ' a second SqlError as success.
        query = DbConfigQuery.GetObjects(Connection, queryList, Nothing, Nothing)
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderObjects(Of Object), CObj(objectList)) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
      Else
        Return False
      End If
    End If
    Return True
  End Function

  Public Overrides Function LoadObjectInfo(ByVal queryList As String, schema As String, name As String, objectInfo As IDbObjectInfo) As Boolean
    If Not DbConfigQuery.LoadQueryListVersions(Connection, queryList) Then Return False
    ' Unlike LoadObjects, this uses the inherited ObjectTranslationObject, so it depends on
    ' LoadObjectTranslation having filled it and on LoadQueryLists not having cleared it.
    Dim query As String = DbConfigQuery.GetObjectMetaInfo(Connection, queryList, ObjectTranslationObject, DataLanguage, schema, name)
    ' Only the first row is read into objectInfo; with no rows, objectInfo keeps its previous
    ' values and the call still succeeds.
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderObjectMetaInfo(Of Object), CObj(objectInfo)) Then
      If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError OrElse DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission Then
        query = DbConfigQuery.GetObjectMetaInfo(Connection, queryList, Nothing, Nothing, schema, name)
        If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderObjectMetaInfo(Of Object), CObj(objectInfo)) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
      Else
        Return False
      End If
    End If
    Return True
  End Function

  Public Overrides Function LoadObjectTranslation() As Boolean
    ' Passing the property ByRef makes Visual Basic copy the value the callee assigns back into
    ' ObjectTranslationObject when the call returns; the two methods below store their results the
    ' same way.
    Return GetQueryForObjectTranslation(ObjectTranslationObject)
  End Function

  Public Overrides Function LoadColumnTranslation() As Boolean
    Return GetQueryForColumnTranslation(ColumnTranslationObject)
  End Function

  Public Overrides Function LoadValueQueryObject() As Boolean
    Return GetQueryForParameterValues(ValueQueryObject)
  End Function

  Public Overrides Function GetQueryForObjectTranslation(ByRef query As String) As Boolean
    ' A failure whose status is SqlError still returns True with query as the callee left it; any
    ' other failure returns False. The GetQueryFor* methods below follow the same rule.
    If Not DbConfigQuery.GetQueryForObjectTranslation(Connection, query) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
    Return True
  End Function

  Public Overrides Function GetQueryForColumnTranslation(ByRef query As String) As Boolean
    If Not DbConfigQuery.GetQueryForColumnTranslation(Connection, query) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
    Return True
  End Function

  Public Overrides Function GetQueryForEventHandlers(ByRef query As String) As Boolean
    If Not DbConfigQuery.GetQueryForEventHandlers(Connection, query) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
    Return True
  End Function

  Public Overrides Function GetQueryForParameterValues(ByRef query As String) As Boolean
    If Not DbConfigQuery.GetQueryForParameterValues(Connection, query) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
    Return True
  End Function

  Public Overrides Function GetQueryForObjectFormats(ByRef query As String) As Boolean
    If Not DbConfigQuery.GetQueryForObjectFormats(Connection, query) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
    Return True
  End Function

  Public Overrides Function GetQueryForObjectFormatUpdate(ByRef query As String) As Boolean
    If Not DbConfigQuery.GetQueryForObjectFormatUpdate(Connection, query) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError Then Return False
    Return True
  End Function

  Public Overrides Function LoadFields(Of T As IDbFieldInfo)(ByVal schema As String, ByVal name As String, code As String, objectType As DbObjectType, ByVal fields As ICollection(Of T)) As Boolean
    ' code is not used for fields; the current column translation, data language and value query
    ' object are passed on, so the private overload can drop them one by one on retry.
    Return LoadFields(schema, name, objectType, fields, ColumnTranslationObject, DataLanguage, ValueQueryObject)
  End Function

  Private Overloads Function LoadFields(Of T As IDbFieldInfo)(ByVal schema As String, ByVal name As String, objectType As DbObjectType, ByVal fields As ICollection(Of T), columnTranslationObject As String, dataLanguage As String, valueQueryObject As String) As Boolean
    Dim query As String
    ' Tables and views use the fields query; any other type uses the procedure fields query, which
    ' may be empty for the server.
    If objectType.IsDbTableOrView Then
      query = DbConfigQuery.GetFields(Connection, schema, name, columnTranslationObject, dataLanguage, valueQueryObject)
    Else
      query = DbConfigQuery.GetProcedureFields(Connection, schema, name, columnTranslationObject, dataLanguage)
      ' An empty procedure query means no fields to load; this returns True before the clear
      ' below, so fields keeps its previous contents.
      If String.IsNullOrEmpty(query) Then Return True
    End If
    ' Cleared before every attempt, including each recursive retry, so rows from a failed attempt
    ' are not mixed with the retry's rows.
    fields.Clear()
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderFields(Of Object), CObj(fields)) Then
      If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError OrElse DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission Then
        ' When a table or view query fails and the error message mentions sys.columns after its
        ' first character, the fields query is rebuilt from a DbServerQueriesSqlServer2000 query
        ' set instead of the Connection; if that succeeds the load is done, otherwise the retry
        ' ladder below runs.
        If objectType.IsDbTableOrView AndAlso DbLastExecuteStatus.LastMessage.IndexOf("sys.columns", StringComparison.OrdinalIgnoreCase) > 0 Then
          Dim queries As New DbServerQueriesSqlServer2000
          query = DbConfigQuery.GetFields(queries, schema, name, columnTranslationObject, dataLanguage, valueQueryObject)
          If DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderFields(Of Object), CObj(fields)) Then
            Return True
          End If
        End If
        ' Retry ladder: with translation "X" and value query "V", a failure retries with (Nothing,
        ' Nothing, "V"); that call sees an empty translation and a set value query, so its failure
        ' retries with all three Nothing; a failure there hits the both-empty case and returns
        ' False. With only "X" set, the first failure goes straight to the all-Nothing retry.
        If Not String.IsNullOrEmpty(columnTranslationObject) AndAlso Not String.IsNullOrEmpty(valueQueryObject) Then
          Return LoadFields(schema, name, objectType, fields, Nothing, Nothing, valueQueryObject)
        ElseIf String.IsNullOrEmpty(columnTranslationObject) AndAlso String.IsNullOrEmpty(valueQueryObject) Then
          Return False
        Else
          Return LoadFields(schema, name, objectType, fields, Nothing, Nothing, Nothing)
        End If
      Else
        Return False
      End If
    End If
    Return True
  End Function

  Public Overrides Function LoadParameters(Of T As IDbParameterInfo)(ByVal schema As String, ByVal name As String, code As String, objectType As DbObjectType, ByVal parameters As ICollection(Of T)) As Boolean
    If parameters Is Nothing Then Throw New System.ArgumentNullException("parameters")
    If objectType Is Nothing Then Throw New System.ArgumentNullException("objectType")
    Dim informationSchemaObject As String
    ' Code objects get their parameter list from names parsed out of the code text; every other
    ' object type is resolved by schema and name in the overload below.
    If objectType.IsDbCode Then
      If Not String.IsNullOrEmpty(name) Then
        ' A name containing a comma or a single quote is replaced by Nothing, both for building
        ' the information schema text and for the final parameters query.
        If name.IndexOfAny(New Char() {","c, "'"c}) >= 0 Then name = Nothing
      End If
      informationSchemaObject = GetInformationSchemaObjectCodeParameters(schema, name, code)
    Else
      Return LoadParameters(schema, name, parameters)
    End If
    ' No information schema text means no parameters, so the list is emptied and the call
    ' succeeds.
    If String.IsNullOrEmpty(informationSchemaObject) Then
      parameters.Clear()
      Return True
    End If
    Return LoadParameters(schema, name, parameters, ColumnTranslationObject, DataLanguage, ValueQueryObject, informationSchemaObject)
  End Function

  Friend Function GetInformationSchemaObjectCodeParameters(schema As String, name As String, code As String) As String
    Dim names As New List(Of String)
    ' Parameter names are collected from the code with the server's own parameter pattern, and the
    ' server then turns that name list into the information schema text the parameters query
    ' needs.
    DbSqlParser.ExtractParameterNames(code, Connection.Provider.Server.SqlParameterPattern, names)
    Return Connection.Provider.Server.GetInformationSchemaObjectParameters(schema, name, names)
  End Function

  Friend Function GetInformationSchemaObjectHttpParameters(schema As String, name As String, code As String) As String
    Throw New NotImplementedException("HttpParser not implemented")
  End Function

  Friend Function GetInformationSchemaObjectTextParameters(schema As String, name As String, code As String) As String
    Throw New NotImplementedException("TextParser not implemented")
  End Function

  Public Overrides Function LoadParameters(Of T As IDbParameterInfo)(ByVal schema As String, ByVal name As String, ByVal parameters As ICollection(Of T)) As Boolean
    Dim informationSchemaObject As String = Nothing
    ' Starts as True so that a server-provided information schema definition, which returns before
    ' hasParameters is touched, counts as having parameters.
    Dim hasParameters As Boolean = True
    If parameters Is Nothing Then Throw New ArgumentNullException("parameters")
    ' Only a failed read of the parameter list gives False; every other outcome is decided by
    ' hasParameters and the information schema text.
    If Not LoadParameterInformationSchemaObject(schema, name, informationSchemaObject, hasParameters) Then Return False
    If Not hasParameters OrElse String.IsNullOrEmpty(informationSchemaObject) Then
      parameters.Clear()
      Return True
    End If
    Return LoadParameters(schema, name, parameters, ColumnTranslationObject, DataLanguage, ValueQueryObject, informationSchemaObject)
  End Function

  Private Function LoadParameterInformationSchemaObject(schema As String, name As String, ByRef informationSchemaObject As String, ByRef hasParameters As Boolean) As Boolean

    ' check if the information schema definition is provided by the server definition
    informationSchemaObject = Connection.Provider.Server.InformationSchemaObjectParameters
    ' A server-wide definition takes priority and needs no database round trip.
    If Not String.IsNullOrEmpty(informationSchemaObject) Then Return True

    ' get the text that can be parsed into an information schema rowset
    Dim paramListQuery As String = DbConfigQuery.GetParamList(Connection, schema, name)
    ' At this point informationSchemaObject holds the empty server value, so the caller sees no
    ' text and clears its list.
    If String.IsNullOrEmpty(paramListQuery) Then Return True   ' return true, but no parameters have been found
    Dim paramList As Object = Nothing
    ' paramList is a local variable passed ByRef, so the value the callback assigns comes back
    ' here; a failed read returns False without touching hasParameters.
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, paramListQuery, AddressOf DbDataReaders.DbDataReaderToObject(Of Object), paramList) Then Return False
    ' No row or a null value means the object has no parameters. An empty parser result
    ' means the same.
    If paramList Is Nothing Then
      hasParameters = False
    Else
      ' The server's parser turns the raw parameter list text into information schema text for
      ' this object.
      informationSchemaObject = Connection.Provider.Server.ParamListParser(schema, name, paramList.ToString())
      hasParameters = Not String.IsNullOrEmpty(informationSchemaObject)
    End If
    Return True
  End Function

  Private Overloads Function LoadParameters(Of T As IDbParameterInfo)(ByVal schema As String, ByVal name As String, ByVal parameters As ICollection(Of T), columnTranslationObject As String, dataLanguage As String, valueQueryObject As String, informationSchemaObject As String) As Boolean
    Dim query As String
    ' informationSchemaObject is kept unchanged across the retries below; only translation,
    ' language and value query object are dropped.
    query = DbConfigQuery.GetParameters(Connection, schema, name, columnTranslationObject, dataLanguage, valueQueryObject, informationSchemaObject)
    parameters.Clear()
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderParameters(Of Object), CObj(parameters)) Then
      ' Same retry ladder as the private LoadFields: drop translation and language first while
      ' keeping the value query object, then drop everything, and fail once both are already
      ' empty.
      If DbLastExecuteStatus.LastStatus = DbExecuteStatus.SqlError OrElse DbLastExecuteStatus.LastStatus = DbExecuteStatus.NoPermission Then
        If Not String.IsNullOrEmpty(columnTranslationObject) AndAlso Not String.IsNullOrEmpty(valueQueryObject) Then
          Return LoadParameters(schema, name, parameters, Nothing, Nothing, valueQueryObject, informationSchemaObject)
        ElseIf String.IsNullOrEmpty(columnTranslationObject) AndAlso String.IsNullOrEmpty(valueQueryObject) Then
          Return False
        Else
          Return LoadParameters(schema, name, parameters, Nothing, Nothing, Nothing, informationSchemaObject)
        End If
      Else
        Return False
      End If
    End If
    Return True
  End Function

  Public Overrides Function LoadFieldValues(ByVal [field] As IDbFieldBaseInfo, ByVal commandText As String) As Boolean
    ' The field itself is the context, so ExecuteDataReaderValues stores the lookup values on it;
    ' commandText is run exactly as the caller supplied it.
    Return DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, commandText, AddressOf ExecuteDataReaderValues(Of Object), CObj([field]))
  End Function

  Public Overrides Function LoadHandlers(Of T As IDbHandlerInfo)(ByVal schema As String, ByVal name As String, ByVal handlers As ICollection(Of T)) As Boolean
    Dim eventHandlersQuery As String = Nothing
    Dim query As String = Nothing

    If handlers Is Nothing Then Throw New System.ArgumentNullException("handlers")
    ' Cleared before anything else, so even an early False leaves the caller with an empty
    ' collection.
    handlers.Clear()
    ' Unlike GetQueryForEventHandlers above, any failure here returns False, including SqlError.
    If Not DbConfigQuery.GetQueryForEventHandlers(Connection, eventHandlersQuery) Then Return False ' no query defined
    query = DbConfigQuery.GetHandlers(Connection, schema, name, ObjectTranslationObject, DataLanguage, eventHandlersQuery)
    ' A failed read with status SqlError or NoPermission still counts as success, leaving handlers
    ' with whatever rows were read.
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderHandlers(Of Object), CObj(handlers)) AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.SqlError AndAlso DbLastExecuteStatus.LastStatus <> DbExecuteStatus.NoPermission Then Return False
    Return True
  End Function

  Public Overrides Function LoadObjectsWithTableFormats(objectList As ICollection(Of String)) As Boolean
    Dim query As String

    ' Uses Connection.DbFormatLoadQuery as it stands and does not load it;
    ' LoadTableFormatLoadQuery or LoadTableFormat fill it. objectList is not cleared, so entries
    ' are appended.
    query = DbConfigQuery.GetObjectFormatList(Connection, Connection.DbFormatLoadQuery)
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf ExecuteDataReaderQueryObjectList(Of Object), CObj(objectList)) Then Return False
    Return True
  End Function

  Public Overrides Function LoadTableFormatLoadQuery() As Boolean
    ' The load query is cached on the Connection: once it is non-empty it is never fetched again
    ' here, and the ByRef argument stores the fetched query straight on the Connection.
    If String.IsNullOrEmpty(Connection.DbFormatLoadQuery) Then
      If Not DbConfigQuery.GetQueryForObjectFormats(Connection, Connection.DbFormatLoadQuery) Then Return False
    End If
    Return True
  End Function

  Public Overrides Function LoadTableFormatSaveQuery() As Boolean
    If String.IsNullOrEmpty(Connection.DbFormatSaveQuery) Then
      If Not DbConfigQuery.GetQueryForObjectFormatUpdate(Connection, Connection.DbFormatSaveQuery) Then Return False
    End If
    Return True
  End Function

  Public Overrides Function LoadTableFormat(schema As String, name As String, ByRef format As String) As Boolean
    Dim query As String
    Dim result As Object

    If String.IsNullOrEmpty(Connection.DbFormatLoadQuery) Then
      ' Unlike LoadTableFormatLoadQuery, an empty query after loading is a failure here, because
      ' no format can be read without it.
      If Not DbConfigQuery.GetQueryForObjectFormats(Connection, Connection.DbFormatLoadQuery) OrElse String.IsNullOrEmpty(Connection.DbFormatLoadQuery) Then Return False
    End If
    query = DbConfigQuery.GetObjectFormat(Connection, Connection.DbFormatLoadQuery, schema, name)
    result = Nothing
    ' result is a local variable passed ByRef, so the value the callback reads comes back here.
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf DbDataReaders.DbDataReaderToObject(Of Object), result) Then Return False
    ' With no row or no value, format keeps what the caller passed and the call still succeeds.
    If result IsNot Nothing Then format = result.ToString
    Return True
  End Function

  Public Overrides Function SaveTableFormat(schema As String, name As String, format As String) As Boolean
    Dim query As String

    ' The save query is fetched once and cached on the Connection, the same way as the load query.
    If String.IsNullOrEmpty(Connection.DbFormatSaveQuery) Then
      If Not DbConfigQuery.GetQueryForObjectFormatUpdate(Connection, Connection.DbFormatSaveQuery) OrElse String.IsNullOrEmpty(Connection.DbFormatSaveQuery) Then Return False
    End If
    If String.IsNullOrEmpty(Connection.DbFormatSaveQuery) Then Return False
    query = DbConfigQuery.SaveObjectFormat(Connection, Connection.DbFormatSaveQuery, schema, name, format)
    ' The save runs as a non-query; its success is the method's result.
    If Not DbSqlConnect.DbExecuteNonQuery(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query) Then Return False
    Return True
  End Function

  Public Overrides Function TestConnection(ByVal force As Boolean, ByVal connectionTimeout As Integer) As DbExecuteStatus
    Dim database As String

    ' The database name comes from the configuration queries and is passed to the connection test
    ' with the encryption and trust settings.
    database = DbConfigQuery.GetDatabaseName(Connection)
    Return DbSqlConnect.TestConnection(Connection.DatabaseProvider, Connection.DatabaseConnectionString, Connection.Encrypt, Connection.Trust, force, connectionTimeout, database)
  End Function

  Public Overrides Function LoadDatabases(databaseList As ICollection(Of String)) As Boolean
    Dim query As String = DbConfigQuery.GetDatabases(Connection)
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf DbDataReaders.DbDataReaderToStringList(Of Object), CObj(databaseList)) Then
      ' When the error message mentions sys.databases after its first character, the list query is
      ' rebuilt from a DbServerQueriesSqlServer2000 query set and that second run decides the
      ' result.
      If DbLastExecuteStatus.LastMessage.IndexOf("sys.databases", StringComparison.OrdinalIgnoreCase) > 0 Then
        ' SQL 2000 Servers
        Dim queries As New DbServerQueriesSqlServer2000
        query = DbConfigQuery.GetDatabases(queries)
        Return DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf DbDataReaders.DbDataReaderToStringList(Of Object), CObj(databaseList))
      End If
      Return False
    End If
    Return True
  End Function

  Public Overrides Function LoadSchemas(schemaList As ICollection(Of String)) As Boolean
    Dim query As String

    If schemaList Is Nothing Then Throw New System.ArgumentNullException("schemaList")
    query = DbConfigQuery.GetSchemasCanCreateTable(Connection)
    ' Cleared before the empty-query check, so a server without a schema query yields an empty
    ' list and True.
    schemaList.Clear()
    If String.IsNullOrEmpty(query) Then Return True
    If Not DbSqlConnect.DbExecuteReader(Connection.DatabaseProvider, Connection.DatabaseConnectionString, query, AddressOf DbDataReaders.DbDataReaderToStringList(Of Object), CObj(schemaList)) Then
      ' When the failure mentions HAS_PERMS_BY_NAME after its first character, the list falls back
      ' to the single schema dbo and the call succeeds.
      If DbLastExecuteStatus.LastMessage.IndexOf("HAS_PERMS_BY_NAME", StringComparison.OrdinalIgnoreCase) > 0 Then
        ' the permission check is not available, use the default schema
        schemaList.Add("dbo")
        Return True
      End If
      Return False
    End If
    Return True
  End Function

  ' #### PRIVATE methods ####
  Private Shared Function GetConfigString(ByVal reader As System.Data.IDataReader, ByVal ordinal As Integer) As String
    Dim columnObject As Object

    ' Any exception while reading the column, such as an ordinal beyond the columns the query
    ' returned, yields Nothing; a query with fewer columns therefore still loads, and the missing
    ' properties stay Nothing.
    Try
      columnObject = reader.GetValue(ordinal)
    Catch ex As Exception
      Return Nothing
    End Try
    If System.DBNull.Value.Equals(columnObject) OrElse columnObject Is Nothing Then Return Nothing
    ' Values are trimmed, so " dbo " becomes "dbo"; DBNull and Nothing both give Nothing.
    Return Trim(columnObject.ToString)
  End Function

  ' not trimming 
  Private Shared Function GetConfigStringAsIs(ByVal reader As System.Data.IDataReader, ByVal ordinal As Integer) As String
    ' No trimming and no exception handling: a missing column throws. Field names are read this
    ' way so leading or trailing spaces in them survive.
    If reader.IsDBNull(ordinal) Then Return Nothing
    Return reader.GetValue(ordinal).ToString
  End Function

  Private Sub ExecuteDataReaderQueryList(Of T)(reader As IDataReader, ByRef context As T)
    ' The collection passed as context must also implement the non-generic IList, or this cast
    ' throws InvalidCastException; the other list callbacks below share this rule.
    Dim queryList As IList = DirectCast(DirectCast(context, Object), IList)
    Dim item As IDbQueryListInfo

    ' Columns 0 to 3 are schema, name, version and translated name. Rows are not de-duplicated,
    ' and items are appended to the existing list.
    Do While reader.Read
      item = Factory.CreateQueryListInfo()
      item.ObjectSchema = GetConfigString(reader, 0)
      item.ObjectName = GetConfigString(reader, 1)
      item.Version = GetConfigString(reader, 2)
      item.TranslatedName = GetConfigString(reader, 3)
      queryList.Add(item)
    Loop
  End Sub

  Private Shared Sub ReadObjectMetaInfo(ByVal reader As IDataReader, info As IDbObjectInfo)
    Dim editProcedureType As String
    Dim insertProcedure As String
    Dim updateProcedure As String
    Dim deleteProcedure As String
    ' Column layout: 0 schema, 1 name, 2 type name, 3 object code, 4 to 6 insert, update and
    ' delete procedures, 7 edit type, 8 to 10 translated name, description and comment.
    Dim objectCode As String = GetConfigString(reader, 3)
    insertProcedure = GetConfigString(reader, 4)
    updateProcedure = GetConfigString(reader, 5)
    deleteProcedure = GetConfigString(reader, 6)
    editProcedureType = GetConfigString(reader, 7)
    ' Edit type is derived: an updatable or triggered view with no insert procedure is resolved
    ' from its code; no insert procedure otherwise gives no edit type; three equal procedures
    ' (ignoring case) give TABLE; anything else gives PROCEDURE.
    If String.IsNullOrEmpty(insertProcedure) AndAlso (String.Equals(editProcedureType, "UPDATABLE VIEW", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(editProcedureType, "TRIGGERED VIEW", StringComparison.OrdinalIgnoreCase)) Then
      ' updatable view and triggered view may have no insert query defined
      If Not String.IsNullOrEmpty(objectCode) Then
        ' If the parser finds a table in the view's code, that table becomes the insert, update
        ' and delete target and the edit type becomes TABLE; otherwise the procedures stay empty
        ' and the type stays as read.
        Dim table As String = DbSqlParser.GetQueryObjectFromCommandText(objectCode)
        If Not String.IsNullOrEmpty(table) Then
          insertProcedure = table
          updateProcedure = table
          deleteProcedure = table
          editProcedureType = "TABLE"
        End If
        ' The object code is cleared whenever a view's code was examined, whether or not a table
        ' was found in it.
        objectCode = Nothing
      End If
    ElseIf String.IsNullOrEmpty(insertProcedure) Then
      editProcedureType = Nothing
    ElseIf String.Equals(insertProcedure, updateProcedure, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(insertProcedure, deleteProcedure, StringComparison.OrdinalIgnoreCase) Then
      editProcedureType = "TABLE"
    Else
      editProcedureType = "PROCEDURE"
    End If
    info.ObjectType.TypeName = GetConfigString(reader, 2)
    info.ObjectCode = objectCode
    info.ObjectSchema = GetConfigString(reader, 0)
    info.ObjectName = GetConfigString(reader, 1)
    info.InsertProcedure = insertProcedure
    info.UpdateProcedure = updateProcedure
    info.DeleteProcedure = deleteProcedure
    info.EditProcedureType = editProcedureType

    info.TranslatedName = GetConfigString(reader, 8)
    info.TranslatedDescription = GetConfigString(reader, 9)
    info.TranslatedComment = GetConfigString(reader, 10)
  End Sub

  Private Sub ExecuteDataReaderObjects(Of T)(reader As IDataReader, ByRef context As T)
    Dim objectList As IList = DirectCast(DirectCast(context, Object), IList)
    Dim item As IDbObjectInfo
    Dim objectID As String

    ' The id is "schema.name" when the server supports schemas and just the name otherwise,
    ' compared ordinally: the first row with an id wins, and "dbo.A" and "DBO.A" are both kept.
    Dim hash As New HashSet(Of String)(StringComparer.Ordinal)
    Dim isSchemaSupported As Boolean = Connection.Provider.Server.IsSchemaSupported
    Do While reader.Read
      item = Factory.CreateObjectInfo()
      ReadObjectMetaInfo(reader, item)
      objectID = If(isSchemaSupported, item.ObjectSchema & "." & item.ObjectName, item.ObjectName)
      If Not hash.Contains(objectID) Then
        hash.Add(objectID)
        objectList.Add(item)
      End If
    Loop
  End Sub

  Private Sub ExecuteDataReaderObjectMetaInfo(Of T)(reader As IDataReader, ByRef context As T)
    Dim info As IDbObjectInfo = DirectCast(DirectCast(context, Object), IDbObjectInfo)

    ' Only the first row is used; with no rows, info keeps its previous values.
    If reader.Read() Then
      ReadObjectMetaInfo(reader, info)
    End If
  End Sub

  Private Sub ExecuteDataReaderFields(Of T)(reader As IDataReader, ByRef context As T)
    Dim fields As IList = DirectCast(DirectCast(context, Object), IList)
    Dim item As IDbFieldInfo
    Dim fieldName As String
    Dim hash As New HashSet(Of String)(StringComparer.Ordinal)

    ' Columns 0 and 1 are skipped; the name comes from column 2 untrimmed. The value query columns
    ' are read in the order 17, 18, 15, 16, but each goes to its own property.
    Do While reader.Read
      item = Factory.CreateFieldInfo()
      With item
        .Name = GetConfigStringAsIs(reader, 2)
        .OrdinalPosition = GetConfigString(reader, 3)
        .ColumnDefault = GetConfigString(reader, 4)
        .IsNullable = GetConfigString(reader, 5)
        .IsIdentity = GetConfigString(reader, 6)
        .IsComputed = GetConfigString(reader, 7)
        .DataType = GetConfigString(reader, 8)
        .MaxLength = GetConfigString(reader, 9)
        .Precision = GetConfigString(reader, 10)
        .Scale = GetConfigString(reader, 11)
        .IsPrimaryKey = GetConfigString(reader, 12)
        .TranslatedName = GetConfigString(reader, 13)
        .TranslatedDescription = GetConfigString(reader, 14)
        .ValueQueryType.TypeName = GetConfigString(reader, 17)
        .ValueQueryCode = GetConfigString(reader, 18)
        .ValueQuerySchema = GetConfigString(reader, 15)
        .ValueQueryName = GetConfigString(reader, 16)
        fieldName = item.Name
        ' De-duplicated by exact name, ordinal and case-sensitive: the first row for a name wins,
        ' and only the first field whose name is Nothing is kept.
        If Not hash.Contains(fieldName) Then
          hash.Add(fieldName)
          fields.Add(item)
        End If
      End With
    Loop
  End Sub

  Private Sub ExecuteDataReaderParameters(Of T)(reader As IDataReader, ByRef context As T)
    Dim parameters As IList = DirectCast(DirectCast(context, Object), IList)
    Dim item As IDbParameterInfo
    Dim parameterName As String
    Dim hash As New HashSet(Of String)(StringComparer.Ordinal)

    ' Columns 0 and 1 are skipped; unlike fields, the parameter name at column 4 is trimmed before
    ' it becomes the de-duplication key.
    Do While reader.Read
      item = Factory.CreateParameterInfo()
      With item
        .OrdinalPosition = GetConfigString(reader, 2)
        .ParameterMode = GetConfigString(reader, 3)
        .Name = GetConfigString(reader, 4)
        .DataType = GetConfigString(reader, 5)
        .MaxLength = GetConfigString(reader, 6)
        .Precision = GetConfigString(reader, 7)
        .Scale = GetConfigString(reader, 8)
        .TranslatedName = GetConfigString(reader, 9)
        .TranslatedDescription = GetConfigString(reader, 10)
        .ValueQueryType.TypeName = GetConfigString(reader, 13)
        .ValueQueryCode = GetConfigString(reader, 14)
        .ValueQuerySchema = GetConfigString(reader, 11)
        .ValueQueryName = GetConfigString(reader, 12)
        parameterName = item.Name
        If Not hash.Contains(parameterName) Then
          hash.Add(parameterName)
          parameters.Add(item)
        End If
      End With
    Loop
  End Sub

  ' read a lookup column values
  Private Shared Sub ExecuteDataReaderValues(Of T)(reader As IDataReader, ByRef context As T)
    Dim item As IDbFieldBaseInfo = DirectCast(DirectCast(context, Object), IDbFieldBaseInfo)
    ' A second column, when present, supplies the display name for each value; with one column the
    ' value is named from itself.
    item.HasValueNames = (reader.FieldCount > 1)
    Dim values As New List(Of KeyValuePair(Of String, Object))
    Dim emptyFound As Boolean = False
    Dim value As Object = Nothing
    Dim valueName As String = Nothing
    Dim dt As DateTime
    Do While reader.Read
      If reader.IsDBNull(0) Then
        value = Nothing
      Else
        value = reader.GetValue(0)
        If TypeOf (value) Is TimeSpan Then
          ' dt is never assigned, so it holds the default DateTime; a TimeSpan value becomes a
          ' DateTime on that default date carrying the same time of day.
          value = dt.Add(CType(value, TimeSpan))
        End If
      End If
      ' A DBNull name column falls back to naming the row from its value, so a row is only dropped
      ' below when that conversion also yields Nothing.
      If item.HasValueNames AndAlso Not reader.IsDBNull(1) Then valueName = DbSqlHelper.ExcelValueToRibbonValue(reader.GetValue(1)) Else valueName = DbSqlHelper.ExcelValueToRibbonValue(value)
      ' However many empty rows appear, and wherever they appear, they collapse into one empty
      ' entry that is inserted first. A row whose name is Nothing but whose value is not
      ' Nothing is dropped.
      If value Is Nothing AndAlso String.IsNullOrEmpty(valueName) Then
        ' the first empty value row is the one displayed
        emptyFound = True
      ElseIf valueName IsNot Nothing Then
        values.Add(New KeyValuePair(Of String, Object)(valueName, value))
      End If
    Loop
    If emptyFound Then values.Insert(0, New KeyValuePair(Of String, Object)(String.Empty, Nothing))
    ' The list is handed to the field in one call after all rows are read, so the field only ever
    ' receives the complete list.
    item.SetValues(values)
  End Sub

  Private Sub ExecuteDataReaderHandlers(Of T)(reader As IDataReader, ByRef context As T)
    Dim handlers As IList = DirectCast(DirectCast(context, Object), IList)
    Dim item As IDbHandlerInfo
    Dim hash As New HashSet(Of String)(StringComparer.Ordinal)
    Dim handlerKey As String
    ' Columns 0 to 13 map to object, column, event, handler, target sheet, translations, menu
    ' order and edit parameters; rows are appended to the already cleared handler list.
    Do While reader.Read
      item = Factory.CreateHandlerInfo
      With item
        .ObjectSchema = GetConfigString(reader, 0)
        .ObjectName = GetConfigString(reader, 1)
        .ColumnName = GetConfigString(reader, 2)
        .EventName = GetConfigString(reader, 3)
        .HandlerType.TypeName = GetConfigString(reader, 6)
        .HandlerCode = GetConfigString(reader, 7)
        .HandlerSchema = GetConfigString(reader, 4)
        .HandlerName = GetConfigString(reader, 5)
        .TargetSheet = GetConfigString(reader, 8)
        .TranslatedHandlerName = GetConfigString(reader, 9)
        .TranslatedHandlerDescription = GetConfigString(reader, 10)
        .TranslatedHandlerComment = GetConfigString(reader, 11)
        .MenuOrder = GetConfigString(reader, 12)
        .EditParameters = GetConfigString(reader, 13)
        With item
          ' The key joins object, column, event and handler, with Nothing parts formatting as
          ' empty text; "dbo", "Orders", no column, "Change", "dbo", "H" gives
          ' "dbo.Orders-.Change-dbo.H".
          handlerKey = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}.{1}-{2}.{3}-{4}.{5}", .ObjectSchema, .ObjectName, .ColumnName, .EventName, .HandlerSchema, .HandlerName)
        End With
        ' Menu separators bypass the duplicate check, so every separator row is kept; for other
        ' handlers the first row with a key wins.
        If Not hash.Contains(handlerKey) OrElse item.HandlerType.IsMenuSeparator Then
          hash.Add(handlerKey)
          handlers.Add(item)
        End If
      End With
    Loop
  End Sub

  Private Shared Sub ExecuteDataReaderQueryObjectList(Of T)(reader As IDataReader, ByRef context As T)
    ' Unlike the other list callbacks, this needs a generic IList(Of String); any other collection
    ' makes the cast throw.
    Dim list As IList(Of String) = DirectCast(DirectCast(context, Object), IList(Of String))
    Do While reader.Read()
      If reader.IsDBNull(0) Then
        ' A NULL schema still gets the dot, so an object named "T" with no schema becomes ".T",
        ' while schema "dbo" gives "dbo.T".
        list.Add("." & GetConfigString(reader, 1))
      Else
        list.Add(GetConfigString(reader, 0) & "." & GetConfigString(reader, 1))
      End If
    Loop
  End Sub

End Class
