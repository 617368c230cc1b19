Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class for the server query texts in ServerQueries.resx. A name
    '''  with no entry in the file reads as Nothing, which the callers treat as not supported.
    '''</summary>
    Friend Class ServerQueries

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("gsqlcmd.ServerQueries", GetType(ServerQueries).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property Db2GetDatabaseName() As String
            Get
                Return ResourceManager.GetString("Db2GetDatabaseName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetDatabases() As String
            Get
                Return ResourceManager.GetString("Db2GetDatabases", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetFieldValues() As String
            Get
                Return ResourceManager.GetString("Db2GetFieldValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetFields() As String
            Get
                Return ResourceManager.GetString("Db2GetFields", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("Db2GetFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetFieldsWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("Db2GetFieldsWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetFieldsWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("Db2GetFieldsWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetFieldsWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("Db2GetFieldsWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetFieldsWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("Db2GetFieldsWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetHandlers20() As String
            Get
                Return ResourceManager.GetString("Db2GetHandlers20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetHandlers30() As String
            Get
                Return ResourceManager.GetString("Db2GetHandlers30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetHandlers50() As String
            Get
                Return ResourceManager.GetString("Db2GetHandlers50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetHandlersTranslated20() As String
            Get
                Return ResourceManager.GetString("Db2GetHandlersTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetHandlersTranslated30() As String
            Get
                Return ResourceManager.GetString("Db2GetHandlersTranslated30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetHandlersTranslated50() As String
            Get
                Return ResourceManager.GetString("Db2GetHandlersTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectFormat() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectFormatList() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectFormatList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsDefault() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsUser20() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsUser50() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsUserTranslated20() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsUserTranslated50() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsWhereDefault() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsWhereDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsWhereDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsWhereDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsWhereUser20() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsWhereUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsWhereUser50() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsWhereUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsWhereUserTranslated20() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsWhereUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetObjectsWhereUserTranslated50() As String
            Get
                Return ResourceManager.GetString("Db2GetObjectsWhereUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetParameters() As String
            Get
                Return ResourceManager.GetString("Db2GetParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetParametersTranslated() As String
            Get
                Return ResourceManager.GetString("Db2GetParametersTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetParametersWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("Db2GetParametersWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetParametersWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("Db2GetParametersWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetParametersWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("Db2GetParametersWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetParametersWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("Db2GetParametersWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetProcedureFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("Db2GetProcedureFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetQueryForColumnTranslation() As String
            Get
                Return ResourceManager.GetString("Db2GetQueryForColumnTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetQueryForEventHandlers() As String
            Get
                Return ResourceManager.GetString("Db2GetQueryForEventHandlers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetQueryForObjectFormatUpdate() As String
            Get
                Return ResourceManager.GetString("Db2GetQueryForObjectFormatUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetQueryForObjectFormats() As String
            Get
                Return ResourceManager.GetString("Db2GetQueryForObjectFormats", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetQueryForObjectTranslation() As String
            Get
                Return ResourceManager.GetString("Db2GetQueryForObjectTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetQueryForParameterValues() As String
            Get
                Return ResourceManager.GetString("Db2GetQueryForParameterValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetQueryForQueryList() As String
            Get
                Return ResourceManager.GetString("Db2GetQueryForQueryList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetQueryForQueryListTranslated() As String
            Get
                Return ResourceManager.GetString("Db2GetQueryForQueryListTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2GetSchemasCanCreateTable() As String
            Get
                Return ResourceManager.GetString("Db2GetSchemasCanCreateTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Db2SaveObjectFormat() As String
            Get
                Return ResourceManager.GetString("Db2SaveObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetQueryForQueryListTranslated() As String
            Get
                Return ResourceManager.GetString("SqlCeGetQueryForQueryListTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("MySqlGetDatabaseName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetDatabases() As String
            Get
                Return ResourceManager.GetString("MySqlGetDatabases", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetFieldValues() As String
            Get
                Return ResourceManager.GetString("MySqlGetFieldValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetFields() As String
            Get
                Return ResourceManager.GetString("MySqlGetFields", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("MySqlGetFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetFieldsWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("MySqlGetFieldsWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetFieldsWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("MySqlGetFieldsWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetFieldsWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("MySqlGetFieldsWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetFieldsWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("MySqlGetFieldsWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetHandlers30() As String
            Get
                Return ResourceManager.GetString("MySqlGetHandlers30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetHandlers50() As String
            Get
                Return ResourceManager.GetString("MySqlGetHandlers50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetHandlersTranslated30() As String
            Get
                Return ResourceManager.GetString("MySqlGetHandlersTranslated30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetHandlersTranslated50() As String
            Get
                Return ResourceManager.GetString("MySqlGetHandlersTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectFormat() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectFormatList() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectFormatList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsDefault() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsUser20() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsUser50() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsUserTranslated20() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsUserTranslated50() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsWhereDefault() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsWhereDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsWhereDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsWhereDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsWhereUser20() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsWhereUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsWhereUser50() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsWhereUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsWhereUserTranslated20() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsWhereUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetObjectsWhereUserTranslated50() As String
            Get
                Return ResourceManager.GetString("MySqlGetObjectsWhereUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetParamList() As String
            Get
                Return ResourceManager.GetString("MySqlGetParamList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetParameters() As String
            Get
                Return ResourceManager.GetString("MySqlGetParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetParametersTranslated() As String
            Get
                Return ResourceManager.GetString("MySqlGetParametersTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetParametersWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("MySqlGetParametersWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetParametersWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("MySqlGetParametersWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetParametersWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("MySqlGetParametersWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetParametersWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("MySqlGetParametersWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetProcedureFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("MySqlGetProcedureFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetQueryForColumnTranslation() As String
            Get
                Return ResourceManager.GetString("MySqlGetQueryForColumnTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetQueryForEventHandlers() As String
            Get
                Return ResourceManager.GetString("MySqlGetQueryForEventHandlers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetQueryForObjectFormatUpdate() As String
            Get
                Return ResourceManager.GetString("MySqlGetQueryForObjectFormatUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetQueryForObjectFormats() As String
            Get
                Return ResourceManager.GetString("MySqlGetQueryForObjectFormats", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetQueryForObjectTranslation() As String
            Get
                Return ResourceManager.GetString("MySqlGetQueryForObjectTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetQueryForParameterValues() As String
            Get
                Return ResourceManager.GetString("MySqlGetQueryForParameterValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetQueryForQueryList() As String
            Get
                Return ResourceManager.GetString("MySqlGetQueryForQueryList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetQueryForQueryListTranslated() As String
            Get
                Return ResourceManager.GetString("MySqlGetQueryForQueryListTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlGetSchemasCanCreateTable() As String
            Get
                Return ResourceManager.GetString("MySqlGetSchemasCanCreateTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MySqlSaveObjectFormat() As String
            Get
                Return ResourceManager.GetString("MySqlSaveObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("NuoDbGetDatabaseName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetDatabases() As String
            Get
                Return ResourceManager.GetString("NuoDbGetDatabases", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetFieldValues() As String
            Get
                Return ResourceManager.GetString("NuoDbGetFieldValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetFields() As String
            Get
                Return ResourceManager.GetString("NuoDbGetFields", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("NuoDbGetFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetFieldsWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("NuoDbGetFieldsWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetFieldsWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetFieldsWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetFieldsWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("NuoDbGetFieldsWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetFieldsWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetFieldsWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetHandlers30() As String
            Get
                Return ResourceManager.GetString("NuoDbGetHandlers30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetHandlers50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetHandlers50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetHandlersTranslated30() As String
            Get
                Return ResourceManager.GetString("NuoDbGetHandlersTranslated30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetHandlersTranslated50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetHandlersTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectFormat() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectFormatList() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectFormatList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsDefault() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsUser20() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsUser50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsUserTranslated20() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsUserTranslated50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsWhereDefault() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsWhereDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsWhereDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsWhereDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsWhereUser20() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsWhereUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsWhereUser50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsWhereUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsWhereUserTranslated20() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsWhereUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetObjectsWhereUserTranslated50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetObjectsWhereUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetParameters() As String
            Get
                Return ResourceManager.GetString("NuoDbGetParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetParametersTranslated() As String
            Get
                Return ResourceManager.GetString("NuoDbGetParametersTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetParametersWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("NuoDbGetParametersWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetParametersWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetParametersWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetParametersWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("NuoDbGetParametersWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetParametersWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("NuoDbGetParametersWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetProcedureFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("NuoDbGetProcedureFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetQueryForColumnTranslation() As String
            Get
                Return ResourceManager.GetString("NuoDbGetQueryForColumnTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetQueryForEventHandlers() As String
            Get
                Return ResourceManager.GetString("NuoDbGetQueryForEventHandlers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetQueryForObjectFormatUpdate() As String
            Get
                Return ResourceManager.GetString("NuoDbGetQueryForObjectFormatUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetQueryForObjectFormats() As String
            Get
                Return ResourceManager.GetString("NuoDbGetQueryForObjectFormats", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetQueryForObjectTranslation() As String
            Get
                Return ResourceManager.GetString("NuoDbGetQueryForObjectTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetQueryForParameterValues() As String
            Get
                Return ResourceManager.GetString("NuoDbGetQueryForParameterValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetQueryForQueryList() As String
            Get
                Return ResourceManager.GetString("NuoDbGetQueryForQueryList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetQueryForQueryListTranslated() As String
            Get
                Return ResourceManager.GetString("NuoDbGetQueryForQueryListTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbGetSchemasCanCreateTable() As String
            Get
                Return ResourceManager.GetString("NuoDbGetSchemasCanCreateTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuoDbSaveObjectFormat() As String
            Get
                Return ResourceManager.GetString("NuoDbSaveObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("OraGetDatabaseName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetDatabases() As String
            Get
                Return ResourceManager.GetString("OraGetDatabases", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetFieldValues() As String
            Get
                Return ResourceManager.GetString("OraGetFieldValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetFields() As String
            Get
                Return ResourceManager.GetString("OraGetFields", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("OraGetFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetFieldsWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("OraGetFieldsWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetFieldsWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("OraGetFieldsWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetFieldsWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("OraGetFieldsWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetFieldsWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("OraGetFieldsWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetHandlers20() As String
            Get
                Return ResourceManager.GetString("OraGetHandlers20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetHandlers30() As String
            Get
                Return ResourceManager.GetString("OraGetHandlers30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetHandlers50() As String
            Get
                Return ResourceManager.GetString("OraGetHandlers50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetHandlersTranslated20() As String
            Get
                Return ResourceManager.GetString("OraGetHandlersTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetHandlersTranslated30() As String
            Get
                Return ResourceManager.GetString("OraGetHandlersTranslated30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetHandlersTranslated50() As String
            Get
                Return ResourceManager.GetString("OraGetHandlersTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectFormat() As String
            Get
                Return ResourceManager.GetString("OraGetObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectFormatList() As String
            Get
                Return ResourceManager.GetString("OraGetObjectFormatList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsDefault() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsUser20() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsUser50() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsUserTranslated20() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsUserTranslated50() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsWhereDefault() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsWhereDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsWhereDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsWhereDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsWhereUser20() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsWhereUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsWhereUser50() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsWhereUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsWhereUserTranslated20() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsWhereUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetObjectsWhereUserTranslated50() As String
            Get
                Return ResourceManager.GetString("OraGetObjectsWhereUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetParameters() As String
            Get
                Return ResourceManager.GetString("OraGetParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetParametersTranslated() As String
            Get
                Return ResourceManager.GetString("OraGetParametersTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetParametersWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("OraGetParametersWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetParametersWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("OraGetParametersWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetParametersWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("OraGetParametersWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetParametersWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("OraGetParametersWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetProcedureFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("OraGetProcedureFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetQueryForColumnTranslation() As String
            Get
                Return ResourceManager.GetString("OraGetQueryForColumnTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetQueryForEventHandlers() As String
            Get
                Return ResourceManager.GetString("OraGetQueryForEventHandlers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetQueryForObjectFormatUpdate() As String
            Get
                Return ResourceManager.GetString("OraGetQueryForObjectFormatUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetQueryForObjectFormats() As String
            Get
                Return ResourceManager.GetString("OraGetQueryForObjectFormats", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetQueryForObjectTranslation() As String
            Get
                Return ResourceManager.GetString("OraGetQueryForObjectTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetQueryForParameterValues() As String
            Get
                Return ResourceManager.GetString("OraGetQueryForParameterValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetQueryForQueryList() As String
            Get
                Return ResourceManager.GetString("OraGetQueryForQueryList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetQueryForQueryListTranslated() As String
            Get
                Return ResourceManager.GetString("OraGetQueryForQueryListTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraGetSchemasCanCreateTable() As String
            Get
                Return ResourceManager.GetString("OraGetSchemasCanCreateTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OraSaveObjectFormat() As String
            Get
                Return ResourceManager.GetString("OraSaveObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetDatabaseName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetDatabases() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetDatabases", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetFieldValues() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetFieldValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetFields() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetFields", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetFieldsWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetFieldsWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetFieldsWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetFieldsWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetHandlers50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetHandlers50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetHandlersTranslated50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetHandlersTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectFormat() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectFormatList() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectFormatList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectsDefault() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectsDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectsDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectsDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectsUser50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectsUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectsUserTranslated50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectsUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectsWhereDefault() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectsWhereDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectsWhereDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectsWhereDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectsWhereUser50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectsWhereUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetObjectsWhereUserTranslated50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetObjectsWhereUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetParameters() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetParametersTranslated() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetParametersTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetParametersWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetParametersWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetParametersWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetParametersWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetProcedureFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetProcedureFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetQueryForColumnTranslation() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetQueryForColumnTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetQueryForEventHandlers() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetQueryForEventHandlers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetQueryForObjectFormatUpdate() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetQueryForObjectFormatUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetQueryForObjectFormats() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetQueryForObjectFormats", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetQueryForObjectTranslation() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetQueryForObjectTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetQueryForParameterValues() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetQueryForParameterValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetQueryForQueryList() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetQueryForQueryList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetQueryForQueryListTranslated() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetQueryForQueryListTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlGetSchemasCanCreateTable() As String
            Get
                Return ResourceManager.GetString("PostgreSqlGetSchemasCanCreateTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PostgreSqlSaveObjectFormat() As String
            Get
                Return ResourceManager.GetString("PostgreSqlSaveObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("SqlCeGetDatabaseName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetFieldValues() As String
            Get
                Return ResourceManager.GetString("SqlCeGetFieldValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetFields() As String
            Get
                Return ResourceManager.GetString("SqlCeGetFields", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("SqlCeGetFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetFieldsWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("SqlCeGetFieldsWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetFieldsWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetFieldsWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetFieldsWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("SqlCeGetFieldsWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetFieldsWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetFieldsWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetHandlers30() As String
            Get
                Return ResourceManager.GetString("SqlCeGetHandlers30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetHandlers50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetHandlers50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetHandlersTranslated30() As String
            Get
                Return ResourceManager.GetString("SqlCeGetHandlersTranslated30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetHandlersTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetHandlersTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectFormat() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectFormatList() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectFormatList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsDefault() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsUser20() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsUser50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsUserTranslated20() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsUserTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsWhereDefault() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsWhereDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsWhereDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsWhereDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsWhereUser20() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsWhereUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsWhereUser50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsWhereUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsWhereUserTranslated20() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsWhereUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetObjectsWhereUserTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetObjectsWhereUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetParameters() As String
            Get
                Return ResourceManager.GetString("SqlCeGetParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetParametersTranslated() As String
            Get
                Return ResourceManager.GetString("SqlCeGetParametersTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetParametersWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("SqlCeGetParametersWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetParametersWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetParametersWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetParametersWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("SqlCeGetParametersWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetParametersWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlCeGetParametersWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetProcedureFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("SqlCeGetProcedureFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetQueryForColumnTranslation() As String
            Get
                Return ResourceManager.GetString("SqlCeGetQueryForColumnTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetQueryForEventHandlers() As String
            Get
                Return ResourceManager.GetString("SqlCeGetQueryForEventHandlers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetQueryForObjectFormatUpdate() As String
            Get
                Return ResourceManager.GetString("SqlCeGetQueryForObjectFormatUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetQueryForObjectFormats() As String
            Get
                Return ResourceManager.GetString("SqlCeGetQueryForObjectFormats", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetQueryForObjectTranslation() As String
            Get
                Return ResourceManager.GetString("SqlCeGetQueryForObjectTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetQueryForParameterValues() As String
            Get
                Return ResourceManager.GetString("SqlCeGetQueryForParameterValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeGetQueryForQueryList() As String
            Get
                Return ResourceManager.GetString("SqlCeGetQueryForQueryList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlCeSaveObjectFormat() As String
            Get
                Return ResourceManager.GetString("SqlCeSaveObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetDatabaseName() As String
            Get
                Return ResourceManager.GetString("SqlGetDatabaseName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetDatabases() As String
            Get
                Return ResourceManager.GetString("SqlGetDatabases", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetDatabasesAzure() As String
            Get
                Return ResourceManager.GetString("SqlGetDatabasesAzure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetFieldValues() As String
            Get
                Return ResourceManager.GetString("SqlGetFieldValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetFields() As String
            Get
                Return ResourceManager.GetString("SqlGetFields", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("SqlGetFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetFieldsWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("SqlGetFieldsWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetFieldsWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("SqlGetFieldsWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetFieldsWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("SqlGetFieldsWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetFieldsWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlGetFieldsWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetHandlers20() As String
            Get
                Return ResourceManager.GetString("SqlGetHandlers20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetHandlers30() As String
            Get
                Return ResourceManager.GetString("SqlGetHandlers30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetHandlers50() As String
            Get
                Return ResourceManager.GetString("SqlGetHandlers50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetHandlersTranslated20() As String
            Get
                Return ResourceManager.GetString("SqlGetHandlersTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetHandlersTranslated30() As String
            Get
                Return ResourceManager.GetString("SqlGetHandlersTranslated30", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetHandlersTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlGetHandlersTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectFormat() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectFormatList() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectFormatList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsDefault() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsUser20() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsUser50() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsUserTranslated20() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsUserTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsWhereDefault() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsWhereDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsWhereDefaultTranslated() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsWhereDefaultTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsWhereUser20() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsWhereUser20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsWhereUser50() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsWhereUser50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsWhereUserTranslated20() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsWhereUserTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetObjectsWhereUserTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlGetObjectsWhereUserTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetParameters() As String
            Get
                Return ResourceManager.GetString("SqlGetParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetParametersTranslated() As String
            Get
                Return ResourceManager.GetString("SqlGetParametersTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetParametersWithValuesQuery20() As String
            Get
                Return ResourceManager.GetString("SqlGetParametersWithValuesQuery20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetParametersWithValuesQuery50() As String
            Get
                Return ResourceManager.GetString("SqlGetParametersWithValuesQuery50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetParametersWithValuesQueryTranslated20() As String
            Get
                Return ResourceManager.GetString("SqlGetParametersWithValuesQueryTranslated20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetParametersWithValuesQueryTranslated50() As String
            Get
                Return ResourceManager.GetString("SqlGetParametersWithValuesQueryTranslated50", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetProcedureFieldsTranslated() As String
            Get
                Return ResourceManager.GetString("SqlGetProcedureFieldsTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetQueryForColumnTranslation() As String
            Get
                Return ResourceManager.GetString("SqlGetQueryForColumnTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetQueryForEventHandlers() As String
            Get
                Return ResourceManager.GetString("SqlGetQueryForEventHandlers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetQueryForObjectFormatUpdate() As String
            Get
                Return ResourceManager.GetString("SqlGetQueryForObjectFormatUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetQueryForObjectFormats() As String
            Get
                Return ResourceManager.GetString("SqlGetQueryForObjectFormats", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetQueryForObjectTranslation() As String
            Get
                Return ResourceManager.GetString("SqlGetQueryForObjectTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetQueryForParameterValues() As String
            Get
                Return ResourceManager.GetString("SqlGetQueryForParameterValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetQueryForQueryList() As String
            Get
                Return ResourceManager.GetString("SqlGetQueryForQueryList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetQueryForQueryListTranslated() As String
            Get
                Return ResourceManager.GetString("SqlGetQueryForQueryListTranslated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlGetSchemasCanCreateTable() As String
            Get
                Return ResourceManager.GetString("SqlGetSchemasCanCreateTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SqlSaveObjectFormat() As String
            Get
                Return ResourceManager.GetString("SqlSaveObjectFormat", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
