''' <summary>
''' Supplies the NuoDb set of query texts behind IDbServerQueries: each string-returning member
''' reads the My.Resources.ServerQueries property named NuoDb plus the member's name, with a
''' lowercase b in the resource prefix even though the class name ends in DB. The class keeps no
''' state, so calls need no particular order and instances are interchangeable. Three members return
''' Nothing instead of text: GetHandlers20, GetHandlersTranslated20 and GetParamList. Callers that
''' may receive this class must handle Nothing from those three before running or editing the
''' result.
''' </summary>
Friend Class DbServerQueriesNuoDB
    Implements IDbServerQueries

#Region " Methods "

    ''' <summary>
    ''' A resource reference such as NuoDbGetDatabaseName is checked at compile time, so renaming
    ''' the entry in the resource file breaks this line until both names agree.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.ServerQueries.NuoDbGetDatabaseName
    End Function

    ''' <summary>
    ''' Binding to IDbServerQueries.GetDatabases comes from the Implements clause, so the function
    ''' could be renamed without losing that mapping.
    ''' </summary>
    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.ServerQueries.NuoDbGetDatabases
    End Function

    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.NuoDbGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.NuoDbGetFieldsTranslated
    End Function

    ''' <summary>
    ''' The 20 and 50 field-value members each read their own entry, NuoDbGetFieldsWithValuesQuery20
    ''' and NuoDbGetFieldsWithValuesQuery50, so an edit to one leaves the other untouched.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.NuoDbGetFieldsWithValuesQuery20
    End Function

    ''' <summary>
    ''' Every Translated member here reads a distinct resource entry rather than transforming its
    ''' untranslated partner, so shared changes must be applied to both entries.
    ''' </summary>
    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.NuoDbGetFieldsWithValuesQueryTranslated20
    End Function

    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.NuoDbGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.NuoDbGetFieldsWithValuesQueryTranslated50
    End Function

    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.NuoDbGetFieldValues
    End Function

    ''' <summary>
    ''' The 20 handler pair returns Nothing in this class, as in the MySql class, while the 30 and
    ''' 50 handler members below return NuoDb text.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        ' Nothing is not an empty string: & treats it as empty, but reading Length or calling Trim
        ' on it throws NullReferenceException.
        Return Nothing
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return My.Resources.ServerQueries.NuoDbGetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.NuoDbGetHandlers50
    End Function

    ''' <summary>
    ''' Same as GetHandlers20: the Translated 20 handler member also returns Nothing, so both
    ''' members of the pair need the same check.
    ''' </summary>
    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns NuoDbGetHandlersTranslated30; this and NuoDbGetHandlers30 are separate entries.
    ''' </summary>
    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return My.Resources.ServerQueries.NuoDbGetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.NuoDbGetHandlersTranslated50
    End Function

    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.NuoDbGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.NuoDbGetObjectFormatList
    End Function

    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.NuoDbGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.NuoDbGetObjectsDefaultTranslated
    End Function

    ''' <summary>
    ''' The 20 object-list members return text here even though the 20 handler members return
    ''' Nothing, so a Nothing check cannot be keyed on the numeric suffix alone.
    ''' </summary>
    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.NuoDbGetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.NuoDbGetObjectsUserTranslated20
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.NuoDbGetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.NuoDbGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' The GetObjectsWhere family reads its own entries alongside GetObjects, with Default, User
    ''' and Translated forms for each.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereDefaultTranslated
    End Function

    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereUserTranslated20
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.NuoDbGetObjectsWhereUserTranslated50
    End Function

    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.NuoDbGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.NuoDbGetParametersTranslated
    End Function

    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.NuoDbGetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.NuoDbGetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.NuoDbGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.NuoDbGetParametersWithValuesQueryTranslated50
    End Function

    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.NuoDbGetProcedureFieldsTranslated
    End Function

    ''' <summary>
    ''' Column and object translation texts are separate entries from the Translated list queries
    ''' above; this member reads NuoDbGetQueryForColumnTranslation only.
    ''' </summary>
    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.NuoDbGetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.NuoDbGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.NuoDbGetQueryForObjectFormats
    End Function

    ''' <summary>
    ''' The update text and SaveObjectFormat read NuoDbGetQueryForObjectFormatUpdate and
    ''' NuoDbSaveObjectFormat respectively; which one runs is left to the caller.
    ''' </summary>
    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.NuoDbGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.NuoDbGetQueryForObjectTranslation
    End Function

    ''' <summary>
    ''' GetQueryForParameterValues and the GetParametersWithValues members read unrelated entries,
    ''' so editing one does not affect the others.
    ''' </summary>
    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.NuoDbGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.NuoDbGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.NuoDbGetQueryForQueryListTranslated
    End Function

    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.NuoDbGetSchemasCanCreateTable
    End Function

    ''' <summary>
    ''' The only member without a Get prefix; its entry still follows the NuoDb-plus-member-name
    ''' rule.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.NuoDbSaveObjectFormat
    End Function

    ''' <summary>
    ''' Declared without an access modifier, which in a Visual Basic class makes the Function
    ''' Public, the same as the members above.
    ''' </summary>
    Function GetParamList() As String Implements IDbServerQueries.GetParamList
        ' Returns Nothing, matching the Db2 and PostgreSql classes, whereas the MySql class
        ' returns a resource string for GetParamList.
        Return Nothing
    End Function

#End Region

End Class
