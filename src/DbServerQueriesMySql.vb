''' <summary>
''' Supplies the MySql set of query texts behind IDbServerQueries, returning for each member the
''' My.Resources.ServerQueries property named MySql plus that member's name, for example
''' MySqlGetParamList for GetParamList. The class holds no state, so one instance can serve every
''' call and no call order is needed. Exactly two members, GetHandlers20 and
''' GetHandlersTranslated20, return Nothing; every other member, GetParamList included, returns a
''' resource string. A caller picking a numbered handler variant from this class therefore gets text
''' for 30 and 50 but Nothing for 20.
''' </summary>
Friend Class DbServerQueriesMySql
    Implements IDbServerQueries

#Region " Methods "

    ''' <summary>
    ''' Reads MySqlGetDatabaseName through the generated resource property each time it is called;
    ''' nothing is stored in the instance between calls.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.ServerQueries.MySqlGetDatabaseName
    End Function

    ''' <summary>
    ''' The Implements clause, not the method name, binds this function to
    ''' IDbServerQueries.GetDatabases; adding a member to that interface requires a matching
    ''' function here and in each other implementing class.
    ''' </summary>
    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.ServerQueries.MySqlGetDatabases
    End Function

    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.MySqlGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.MySqlGetFieldsTranslated
    End Function

    ''' <summary>
    ''' The 20 and 50 forms of the field-value query read separate entries, so a change to
    ''' MySqlGetFieldsWithValuesQuery20 leaves MySqlGetFieldsWithValuesQuery50 as it was.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.MySqlGetFieldsWithValuesQuery20
    End Function

    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.MySqlGetFieldsWithValuesQueryTranslated20
    End Function

    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.MySqlGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.MySqlGetFieldsWithValuesQueryTranslated50
    End Function

    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.MySqlGetFieldValues
    End Function

    ''' <summary>
    ''' The 20 handler pair is the only place this class departs from the prefix-plus-name lookup;
    ''' the 30 and 50 handler members below read MySqlGetHandlers30 and MySqlGetHandlers50.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        ' Returns Nothing rather than an empty string; concatenation with & treats it as empty,
        ' but any String method called on it throws NullReferenceException, so callers must test
        ' the result before use.
        Return Nothing
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return My.Resources.ServerQueries.MySqlGetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.MySqlGetHandlers50
    End Function

    ''' <summary>
    ''' Mirrors GetHandlers20: the Translated 20 handler text is also Nothing here, so both halves
    ''' of the pair need the same Nothing check.
    ''' </summary>
    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns MySqlGetHandlersTranslated30, a separate entry from MySqlGetHandlers30; the two
    ''' texts are edited independently.
    ''' </summary>
    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return My.Resources.ServerQueries.MySqlGetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.MySqlGetHandlersTranslated50
    End Function

    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.MySqlGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.MySqlGetObjectFormatList
    End Function

    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.MySqlGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.MySqlGetObjectsDefaultTranslated
    End Function

    ''' <summary>
    ''' Unlike the 20 handler members, the 20 object-list members do return text in this class, so
    ''' Nothing from one numbered family does not imply Nothing from another.
    ''' </summary>
    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.MySqlGetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.MySqlGetObjectsUserTranslated20
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.MySqlGetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.MySqlGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' The GetObjectsWhere members form a family separate from GetObjects, each with Default, User
    ''' and Translated forms backed by their own entries.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereDefaultTranslated
    End Function

    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereUserTranslated20
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.MySqlGetObjectsWhereUserTranslated50
    End Function

    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.MySqlGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.MySqlGetParametersTranslated
    End Function

    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.MySqlGetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.MySqlGetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.MySqlGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.MySqlGetParametersWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' Only a Translated form of the procedure-field query exists among these members; no
    ''' untranslated counterpart is declared on the interface as implemented here.
    ''' </summary>
    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.MySqlGetProcedureFieldsTranslated
    End Function

    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.MySqlGetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.MySqlGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.MySqlGetQueryForObjectFormats
    End Function

    ''' <summary>
    ''' GetQueryForObjectFormats, GetObjectFormat, GetObjectFormatList and this update text each
    ''' read their own MySql entry, so editing the format texts means checking all four.
    ''' </summary>
    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.MySqlGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.MySqlGetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.MySqlGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.MySqlGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.MySqlGetQueryForQueryListTranslated
    End Function

    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.MySqlGetSchemasCanCreateTable
    End Function

    ''' <summary>
    ''' SaveObjectFormat and GetQueryForObjectFormatUpdate above read different entries,
    ''' MySqlSaveObjectFormat and MySqlGetQueryForObjectFormatUpdate; which one runs is chosen by
    ''' the caller.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.MySqlSaveObjectFormat
    End Function

    ''' <summary>
    ''' Declared without an access modifier, which for a Function in a class means Public in Visual
    ''' Basic.
    ''' </summary>
    Function GetParamList() As String Implements IDbServerQueries.GetParamList
        ' Of the four classes in this document, this is the only GetParamList that returns a
        ' resource string; the Db2, NuoDB and PostgreSql versions return Nothing.
        Return My.Resources.ServerQueries.MySqlGetParamList
    End Function

#End Region

End Class
