''' <summary>
''' Declares one parameterless String function for each metadata query task. The tasks cover
''' database names, objects, fields, parameters, event handlers, object formats, translations, query
''' lists, and the schemas where a table can be created. Many tasks come as a plain member and a
''' Translated member, and several add members suffixed 20, 30 or 50. A caller therefore picks the
''' text by choosing the member rather than by passing an option. Because no member takes arguments,
''' any values a query needs cannot come through this interface. The interface is Friend, so only
''' its own assembly can implement or call it.
''' </summary>
Friend Interface IDbServerQueries
  Function GetDatabaseName() As String
  Function GetDatabases() As String
  Function GetFields() As String
  Function GetFieldsTranslated() As String
  Function GetFieldsWithValuesQuery20() As String
  Function GetFieldsWithValuesQueryTranslated20() As String
  Function GetFieldsWithValuesQuery50() As String
  Function GetFieldsWithValuesQueryTranslated50() As String
  Function GetFieldValues() As String
  Function GetHandlers20() As String
  Function GetHandlers30() As String
  Function GetHandlers50() As String
  Function GetHandlersTranslated20() As String
  Function GetHandlersTranslated30() As String
  Function GetHandlersTranslated50() As String
  Function GetObjectFormat() As String
  Function GetObjectFormatList() As String
  Function GetObjectsDefault() As String
  Function GetObjectsDefaultTranslated() As String
  Function GetObjectsUser20() As String
  Function GetObjectsUserTranslated20() As String
  Function GetObjectsUser50() As String
  Function GetObjectsUserTranslated50() As String
  Function GetObjectsWhereDefault() As String
  Function GetObjectsWhereDefaultTranslated() As String
  Function GetObjectsWhereUser20() As String
  Function GetObjectsWhereUserTranslated20() As String
  Function GetObjectsWhereUser50() As String
  Function GetObjectsWhereUserTranslated50() As String
  Function GetParameters() As String
  Function GetParametersTranslated() As String
  Function GetParametersWithValuesQuery20() As String
  Function GetParametersWithValuesQueryTranslated20() As String
  Function GetParametersWithValuesQuery50() As String
  Function GetParametersWithValuesQueryTranslated50() As String
  Function GetProcedureFieldsTranslated() As String
  Function GetQueryForColumnTranslation() As String
  Function GetQueryForEventHandlers() As String
  Function GetQueryForObjectFormats() As String
  Function GetQueryForObjectFormatUpdate() As String
  Function GetQueryForObjectTranslation() As String
  Function GetQueryForParameterValues() As String
  Function GetQueryForQueryList() As String
  Function GetQueryForQueryListTranslated() As String
  Function GetSchemasCanCreateTable() As String
  Function SaveObjectFormat() As String

  Function GetParamList() As String
End Interface
