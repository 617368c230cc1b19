''' <summary>
''' Supplies the Db2 set of query texts behind IDbServerQueries: each member returns the
''' My.Resources.ServerQueries property whose name is Db2 followed by the member's own name, so
''' GetFields yields Db2GetFields and SaveObjectFormat yields Db2SaveObjectFormat. The class keeps
''' no fields and does nothing beyond that lookup, so instances are interchangeable and its members
''' may be called in any order. Because the resource properties are strongly typed, renaming or
''' removing a resource entry stops this file from compiling rather than failing at run time.
''' GetParamList is the one member that returns Nothing; every other member returns a resource
''' string.
''' </summary>
Friend Class DbServerQueriesDB2
    Implements IDbServerQueries

#Region " Methods "

    ''' <summary>
    ''' Each call goes back to the generated resource property, which asks the project's
    ''' ResourceManager for the string under the resource culture; this class keeps no copy of its
    ''' own.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        Return My.Resources.ServerQueries.Db2GetDatabaseName
    End Function

    ''' <summary>
    ''' The Implements clause binds this function to IDbServerQueries.GetDatabases, not the method
    ''' name, so renaming the function keeps the mapping as long as the clause stays.
    ''' </summary>
    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        Return My.Resources.ServerQueries.Db2GetDatabases
    End Function

    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.Db2GetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.Db2GetFieldsTranslated
    End Function

    ''' <summary>
    ''' The 20 and 50 members are separate entry points backed by separate entries,
    ''' Db2GetFieldsWithValuesQuery20 and Db2GetFieldsWithValuesQuery50, so editing one text does
    ''' not change the other.
    ''' </summary>
    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.Db2GetFieldsWithValuesQuery20
    End Function

    ''' <summary>
    ''' Each Translated member reads its own resource entry rather than building on the untranslated
    ''' text, so a change that must hold for both versions has to be made in both entries.
    ''' </summary>
    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.Db2GetFieldsWithValuesQueryTranslated20
    End Function

    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.Db2GetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.Db2GetFieldsWithValuesQueryTranslated50
    End Function

    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.Db2GetFieldValues
    End Function

    ''' <summary>
    ''' All three handler variants, 20, 30 and 50, return text in this class, whereas the MySql and
    ''' NuoDB classes in this document return Nothing for the 20 pair and the PostgreSql class
    ''' returns Nothing for both the 20 and 30 pairs.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return My.Resources.ServerQueries.Db2GetHandlers20
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return My.Resources.ServerQueries.Db2GetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.Db2GetHandlers50
    End Function

    ''' <summary>
    ''' Paired with GetHandlers20 above; like it, this member returns a Db2 resource rather than
    ''' Nothing, so a caller asking this class for either 20 handler text receives a string.
    ''' </summary>
    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return My.Resources.ServerQueries.Db2GetHandlersTranslated20
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return My.Resources.ServerQueries.Db2GetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.Db2GetHandlersTranslated50
    End Function

    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.Db2GetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.Db2GetObjectFormatList
    End Function

    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.Db2GetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.Db2GetObjectsDefaultTranslated
    End Function

    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.Db2GetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.Db2GetObjectsUserTranslated20
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.Db2GetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.Db2GetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' The GetObjectsWhere members form a family separate from the matching GetObjects members,
    ''' each with its own Default, User and Translated forms, so the GetObjects and GetObjectsWhere
    ''' texts for the same form are edited independently.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.Db2GetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.Db2GetObjectsWhereDefaultTranslated
    End Function

    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.Db2GetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.Db2GetObjectsWhereUserTranslated20
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.Db2GetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.Db2GetObjectsWhereUserTranslated50
    End Function

    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.Db2GetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.Db2GetParametersTranslated
    End Function

    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.Db2GetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.Db2GetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.Db2GetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.Db2GetParametersWithValuesQueryTranslated50
    End Function

    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.Db2GetProcedureFieldsTranslated
    End Function

    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.Db2GetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.Db2GetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.Db2GetQueryForObjectFormats
    End Function

    ''' <summary>
    ''' The format-update text here and SaveObjectFormat below read different entries,
    ''' Db2GetQueryForObjectFormatUpdate and Db2SaveObjectFormat; which of the two a caller runs is
    ''' decided outside this class.
    ''' </summary>
    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.Db2GetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.Db2GetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.Db2GetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.Db2GetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.Db2GetQueryForQueryListTranslated
    End Function

    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.Db2GetSchemasCanCreateTable
    End Function

    ''' <summary>
    ''' This is the only member without a Get prefix, yet its resource name still follows the
    ''' Db2-plus-member-name rule that every string-returning member of this class keeps.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.Db2SaveObjectFormat
    End Function

    ''' <summary>
    ''' No access modifier is written; a Function declared in a class without one is Public in
    ''' Visual Basic, so this member is as reachable as the others.
    ''' </summary>
    Function GetParamList() As String Implements IDbServerQueries.GetParamList
        ' Returns Nothing, not an empty string: the & operator treats Nothing as empty, but
        ' calling a String method such as Trim on the result throws NullReferenceException, so
        ' callers must test for Nothing first.
        Return Nothing
    End Function

#End Region

End Class
