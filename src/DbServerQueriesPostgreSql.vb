''' <summary>
''' Supplies the PostgreSql set of query texts behind IDbServerQueries, each text coming from the
''' My.Resources.ServerQueries property named PostgreSql plus the member's name. Thirteen members
''' return Nothing: every member whose name ends in 20, both 30 handler members and GetParamList, so
''' among the numbered variants only the 50 forms carry text. The class keeps no state and needs no
''' call order. A caller that picks a numbered variant must either choose 50 for this class or
''' handle Nothing, since 20 and 30 requests yield no text.
''' </summary>
Friend Class DbServerQueriesPostgreSql
    Implements IDbServerQueries

#Region " Methods "

    ''' <summary>
    ''' Reads PostgreSqlGetDatabaseName through the generated property, which looks the string up
    ''' with the project's ResourceManager on each call.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.ServerQueries.PostgreSqlGetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        ' Binding to IDbServerQueries.GetDatabases comes from the Implements clause, so the
        ' interface mapping survives a rename of this function.
        Return My.Resources.ServerQueries.PostgreSqlGetDatabases
    End Function

    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.PostgreSqlGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetFieldsTranslated
    End Function

    ''' <summary>
    ''' The first of ten 20 members that return Nothing here; concatenation with &amp; treats
    ''' Nothing as empty, but calling a String method on it throws NullReferenceException.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return Nothing
    End Function

    ''' <summary>
    ''' Translated 20 form of the field-value query; returns Nothing just like its untranslated
    ''' partner.
    ''' </summary>
    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return Nothing
    End Function

    ''' <summary>
    ''' The 50 field-value query is the variant with text in this class; it reads
    ''' PostgreSqlGetFieldsWithValuesQuery50.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.PostgreSqlGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetFieldsWithValuesQueryTranslated50
    End Function

    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.PostgreSqlGetFieldValues
    End Function

    ''' <summary>
    ''' GetHandlers20 and GetHandlers30 both return Nothing here, one step further than the MySql
    ''' and NuoDB classes, where only the 20 handler pair does.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return Nothing
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return Nothing
    End Function

    ''' <summary>
    ''' The only untranslated handler member in this class with text; GetHandlersTranslated50 below
    ''' is its translated partner.
    ''' </summary>
    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.PostgreSqlGetHandlers50
    End Function

    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing, matching GetHandlers30, so neither 30 handler member carries text in this
    ''' class.
    ''' </summary>
    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return Nothing
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetHandlersTranslated50
    End Function

    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.PostgreSqlGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.PostgreSqlGetObjectFormatList
    End Function

    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsDefaultTranslated
    End Function

    ''' <summary>
    ''' The 20 object-list members return Nothing here, unlike the Db2, MySql and NuoDB classes,
    ''' where they read resource entries.
    ''' </summary>
    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return Nothing
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return Nothing
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' The Default forms have no numeric suffix and return text here, so a caller asking for the
    ''' Default GetObjects or GetObjectsWhere text does not meet the Nothing that the 20 User forms
    ''' give.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsWhereDefaultTranslated
    End Function

    ''' <summary>
    ''' Both User 20 Where members return Nothing, in step with GetObjectsUser20 and its Translated
    ''' form above.
    ''' </summary>
    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return Nothing
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return Nothing
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetObjectsWhereUserTranslated50
    End Function

    ''' <summary>
    ''' GetParameters and GetParametersTranslated have no suffix and return text, so the Nothing
    ''' results in this class are confined to the numbered members and GetParamList.
    ''' </summary>
    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.PostgreSqlGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetParametersTranslated
    End Function

    ''' <summary>
    ''' Parameter-value queries follow the same split: the 20 pair returns Nothing and the 50 pair
    ''' below reads PostgreSql entries.
    ''' </summary>
    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return Nothing
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return Nothing
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.PostgreSqlGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.PostgreSqlGetParametersWithValuesQueryTranslated50
    End Function

    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetProcedureFieldsTranslated
    End Function

    ''' <summary>
    ''' Column and object translation queries read their own entries,
    ''' PostgreSqlGetQueryForColumnTranslation and PostgreSqlGetQueryForObjectTranslation, separate
    ''' from every Translated list query.
    ''' </summary>
    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForObjectFormats
    End Function

    ''' <summary>
    ''' The update text and SaveObjectFormat read separate entries; which one runs is chosen by the
    ''' caller.
    ''' </summary>
    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.PostgreSqlGetQueryForQueryListTranslated
    End Function

    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.PostgreSqlGetSchemasCanCreateTable
    End Function

    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.PostgreSqlSaveObjectFormat
    End Function

    ''' <summary>
    ''' Declared without an access modifier, which makes this Function Public in a Visual Basic
    ''' class.
    ''' </summary>
    Function GetParamList() As String Implements IDbServerQueries.GetParamList
        ' The thirteenth member returning Nothing in this class; only the MySql class in this
        ' document returns a resource string for GetParamList.
        Return Nothing
    End Function

#End Region

End Class
