Option Explicit On 
Option Strict On

''' <summary>
''' Adds no members of its own. The query texts are read through the shared properties of
''' My.Resources.ServerQueries, so every class below works without an instance of this one.
''' </summary>
Class ServerQueries : Inherits My.Resources.ServerQueries

    ''' <summary>
    ''' Friend keeps construction inside this assembly.
    ''' </summary>
    Friend Sub New()
    End Sub

End Class

''' <summary>
''' Overrides only the eleven members the base marks Overridable. Each one returns the same
''' resource entry the base returns, so this class now yields the same texts as
''' DbServerQueriesSqlServer. Changing a body here changes the text for this class alone.
''' </summary>
Class DbServerQueriesSqlServer2000 : Inherits DbServerQueriesSqlServer

    ''' <summary>
    ''' Same entry as the base GetDatabases. Point it at another entry to give this class its
    ''' own text.
    ''' </summary>
    Public Overrides Function GetDatabases() As String
        ' Reads the entry directly instead of calling MyBase.GetDatabases, so later edits to the
        ' base body do not change this class. A call through IDbServerQueries on an instance of
        ' this class still reaches this override, because the interface is bound to the
        ' Overridable base method and the call dispatches virtually.
        Return My.Resources.ServerQueries.SqlGetDatabases
    End Function

    ''' <summary>
    ''' The base and this override both name SqlGetFields, so a caller gets the same text whether it
    ''' holds this class, its base type or the interface. The two differ only once one of the bodies
    ''' is edited.
    ''' </summary>
    Public Overrides Function GetFields() As String
        Return My.Resources.ServerQueries.SqlGetFields
    End Function

    ''' <summary>
    ''' Has the same shape as GetFields: one property read and no MyBase call. If GetFields here is
    ''' pointed at a new entry and this member is not, the plain and Translated texts of this class
    ''' come from unrelated entries.
    ''' </summary>
    Public Overrides Function GetFieldsTranslated() As String
        Return My.Resources.ServerQueries.SqlGetFieldsTranslated
    End Function

    ''' <summary>
    ''' The 20 and 50 variants are overridden in pairs with their Translated forms. Changing one
    ''' without its partner gives this class texts from two different entries.
    ''' </summary>
    Public Overrides Function GetFieldsWithValuesQuery20() As String
        ' The override names the resource property itself rather than deferring to MyBase.
        ' Renaming the SqlGetFieldsWithValuesQuery20 entry therefore breaks the build both here
        ' and in the matching base method, and both lines must be updated together.
        Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQuery20
    End Function

    ''' <summary>
    ''' Follows the naming rule used throughout the file: the entry is the class prefix followed by
    ''' the member name. For example, GetFieldsWithValuesQueryTranslated20 reads
    ''' SqlGetFieldsWithValuesQueryTranslated20.
    ''' </summary>
    Public Overrides Function GetFieldsWithValuesQueryTranslated20() As String
        Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQueryTranslated20
    End Function

    ''' <summary>
    ''' The 50 forms of the FieldsWithValues group are Overridable like the 20 forms. The base's
    ''' ParametersWithValues members are not, so among the WithValues queries only the fields group
    ''' can vary for this class.
    ''' </summary>
    Public Overrides Function GetFieldsWithValuesQuery50() As String
        Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQuery50
    End Function

    ''' <summary>
    ''' With all four FieldsWithValues forms overridden, a 2000 instance can take its 20 and 50
    ''' texts from entries other than the base's. Its GetFieldValues text still comes from the base
    ''' entry, because that member is fixed.
    ''' </summary>
    Public Overrides Function GetFieldsWithValuesQueryTranslated50() As String
        Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' GetObjectsUser20 and GetObjectsWhereUser20 are not overridden here, because the base
    ''' does not mark them Overridable. Only the 50 forms can differ for this class.
    ''' </summary>
    Public Overrides Function GetObjectsUser50() As String
        ' A call to GetObjectsUser20 on an instance of this class runs the base method and returns
        ' SqlGetObjectsUser20, whatever this override returns. Only calls to the 50 form land
        ' here.
        Return My.Resources.ServerQueries.SqlGetObjectsUser50
    End Function

    ''' <summary>
    ''' An interface call to GetObjectsUserTranslated50 runs this body on a 2000 instance and the
    ''' base body on a plain DbServerQueriesSqlServer instance. Both read the same entry at present.
    ''' </summary>
    Public Overrides Function GetObjectsUserTranslated50() As String
        Return My.Resources.ServerQueries.SqlGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' If the GetObjectsUser50 override above is pointed at another entry, this Where form still
    ''' reads SqlGetObjectsWhereUser50. Nothing in the code links the two members except their
    ''' matching names.
    ''' </summary>
    Public Overrides Function GetObjectsWhereUser50() As String
        Return My.Resources.ServerQueries.SqlGetObjectsWhereUser50
    End Function

    Public Overrides Function GetObjectsWhereUserTranslated50() As String
        Return My.Resources.ServerQueries.SqlGetObjectsWhereUserTranslated50
    End Function

End Class

''' <summary>
''' Implements IDbServerQueries in full and is the base of DbServerQueriesSqlServer2000. Only
''' members marked Overridable can be replaced in the subclass. A Shadows member there would not
''' be reached through IDbServerQueries, because the interface stays bound to the method
''' declared here. To vary another query for the subclass, mark it Overridable here first.
''' </summary>
Class DbServerQueriesSqlServer : Implements IDbServerQueries

    ''' <summary>
    ''' The entries are typed resource properties, so renaming or removing an entry becomes a
    ''' build error rather than a run-time one. Each call reads the resource again, and nothing
    ''' is cached in these classes.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        ' Not Overridable, so a DbServerQueriesSqlServer2000 instance also returns
        ' SqlGetDatabaseName from this method. The subclass cannot supply different text unless
        ' this member is first marked Overridable.
        Return My.Resources.ServerQueries.SqlGetDatabaseName
    End Function

    ''' <summary>
    ''' Overridable so DbServerQueriesSqlServer2000 can supply its own text. That subclass
    ''' returns the same entry.
    ''' </summary>
    Public Overridable Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        ' Returns an entry for this class and its subclass.
        ' DbServerQueriesSqlServerCE.GetDatabases returns Nothing instead, so code that asks for
        ' the database list gets text from only two of the three implementing classes.
        Return My.Resources.ServerQueries.SqlGetDatabases
    End Function

    ''' <summary>
    ''' The Implements clause binds IDbServerQueries.GetFields to this method. Because the method is
    ''' Overridable, interface calls reach the subclass override at run time without any change to
    ''' the interface.
    ''' </summary>
    Public Overridable Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.SqlGetFields
    End Function

    Public Overridable Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.SqlGetFieldsTranslated
    End Function

    ''' <summary>
    ''' Because DbServerQueriesSqlServer2000 overrides this member with its own direct read, an edit
    ''' to this body does not reach that subclass, either through the interface or through a direct
    ''' call.
    ''' </summary>
    Public Overridable Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQuery20
    End Function

    Public Overridable Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQueryTranslated20
    End Function

    ''' <summary>
    ''' Together with the 20 forms, this makes four Overridable FieldsWithValues members. In the
    ''' parameters group further down, all four WithValues members are fixed for the subclass.
    ''' </summary>
    Public Overridable Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQuery50
    End Function

    Public Overridable Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.SqlGetFieldsWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' Not Overridable, so every instance of this class and its subclass returns this entry.
    ''' </summary>
    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        ' GetFieldValues has a single form, with no number suffix and no Translated twin, unlike
        ' the GetFieldsWithValuesQuery members above.
        Return My.Resources.ServerQueries.SqlGetFieldValues
    End Function

    ''' <summary>
    ''' The handlers are the only group here with a 30 form beside the 20 and 50 forms. None of the
    ''' six handler members is Overridable, so the subclass shares all of their texts.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return My.Resources.ServerQueries.SqlGetHandlers20
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return My.Resources.ServerQueries.SqlGetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.SqlGetHandlers50
    End Function

    ''' <summary>
    ''' Each numbered handler form has a Translated twin with the same suffix, and the entry name
    ''' has Translated before the number. For example, GetHandlersTranslated20 reads
    ''' SqlGetHandlersTranslated20.
    ''' </summary>
    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return My.Resources.ServerQueries.SqlGetHandlersTranslated20
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return My.Resources.ServerQueries.SqlGetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.SqlGetHandlersTranslated50
    End Function

    ''' <summary>
    ''' GetObjectFormat, GetObjectFormatList, GetQueryForObjectFormats,
    ''' GetQueryForObjectFormatUpdate and SaveObjectFormat each read their own entry and none of
    ''' them calls another. Any one of these texts can be changed without touching the rest.
    ''' </summary>
    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.SqlGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.SqlGetObjectFormatList
    End Function

    ''' <summary>
    ''' The Default object forms carry no number suffix, while the User forms come in 20 and 50
    ''' versions. A caller that chooses a query by version can choose only among the User forms.
    ''' </summary>
    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.SqlGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.SqlGetObjectsDefaultTranslated
    End Function

    ''' <summary>
    ''' This 20 form is fixed and so shared with DbServerQueriesSqlServer2000, while
    ''' GetObjectsUser50 below can vary. That subclass can therefore return base text for the 20
    ''' form and its own text for the 50 form.
    ''' </summary>
    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.SqlGetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.SqlGetObjectsUserTranslated20
    End Function

    ''' <summary>
    ''' Overridable with its Translated partner and the Where forms below. The 20 forms just
    ''' above are fixed for the subclass.
    ''' </summary>
    Public Overridable Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        ' A call through the interface on a 2000 instance dispatches to the override, which reads
        ' this same entry at present.
        Return My.Resources.ServerQueries.SqlGetObjectsUser50
    End Function

    Public Overridable Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.SqlGetObjectsUserTranslated50
    End Function

    ''' <summary>
    ''' Neither GetObjectsWhereDefault nor its Translated form is Overridable. The Default object
    ''' texts, plain and Where, are therefore identical for both SqlServer classes.
    ''' </summary>
    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.SqlGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.SqlGetObjectsWhereDefaultTranslated
    End Function

    ''' <summary>
    ''' Fixed like GetObjectsUser20. Of the eight ObjectsUser and ObjectsWhereUser members, the four
    ''' 50 forms are Overridable and the four 20 forms are not.
    ''' </summary>
    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.SqlGetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.SqlGetObjectsWhereUserTranslated20
    End Function

    ''' <summary>
    ''' Overridable, like GetObjectsUser50. Keep it in step with GetObjectsWhereUserTranslated50
    ''' when overriding.
    ''' </summary>
    Public Overridable Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        Return My.Resources.ServerQueries.SqlGetObjectsWhereUser50
    End Function

    Public Overridable Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.SqlGetObjectsWhereUserTranslated50
    End Function

    ''' <summary>
    ''' The parameter queries are not Overridable and so are shared with
    ''' DbServerQueriesSqlServer2000 as they stand.
    ''' </summary>
    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        ' The classes in this file declare no fields. Any instance can serve every lookup, and two
        ' instances of the same class always return the same texts.
        Return My.Resources.ServerQueries.SqlGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.SqlGetParametersTranslated
    End Function

    ''' <summary>
    ''' The suffixes match the fields group: 20 and 50, each with a plain and a Translated form,
    ''' four members in all.
    ''' </summary>
    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.SqlGetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.SqlGetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.SqlGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.SqlGetParametersWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' There is no plain GetProcedureFields member in this class. Most other groups come in plain
    ''' and Translated pairs, but this query exists only in its Translated form.
    ''' </summary>
    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.SqlGetProcedureFieldsTranslated
    End Function

    ''' <summary>
    ''' All eight GetQueryFor members are plain functions, so DbServerQueriesSqlServer2000 returns
    ''' exactly these entries for them.
    ''' </summary>
    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.SqlGetQueryForColumnTranslation
    End Function

    ''' <summary>
    ''' This is a separate entry from the numbered GetHandlers forms above. It has no version suffix
    ''' and is the same for every instance.
    ''' </summary>
    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.SqlGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.SqlGetQueryForObjectFormats
    End Function

    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.SqlGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.SqlGetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.SqlGetQueryForParameterValues
    End Function

    ''' <summary>
    ''' GetQueryForQueryList and its Translated form are the only plain and Translated pair among
    ''' the GetQueryFor members. The other six have a single form each.
    ''' </summary>
    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.SqlGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.SqlGetQueryForQueryListTranslated
    End Function

    ''' <summary>
    ''' Returns text for both SqlServer classes and for the Oracle class. The SqlCe class returns
    ''' Nothing, so code that uses this query has to branch on which implementation it holds.
    ''' </summary>
    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        Return My.Resources.ServerQueries.SqlGetSchemasCanCreateTable
    End Function

    ''' <summary>
    ''' The only member whose name does not start with Get. It is still just a text lookup, and
    ''' this class runs nothing itself.
    ''' </summary>
    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        ' SqlSaveObjectFormat still follows the prefix plus member name rule used by every other
        ' entry, even though the member name does not start with Get.
        Return My.Resources.ServerQueries.SqlSaveObjectFormat
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty string. A caller must check for Nothing before running or
    ''' concatenating the result.
    ''' </summary>
    Public Function GetParamList() As String Implements IDbServerQueries.GetParamList
        ' Reading Length or calling a method on this result throws NullReferenceException.
        ' String.IsNullOrEmpty or an Is Nothing test handles it before use.
        Return Nothing
    End Function

End Class

''' <summary>
''' Not derived from DbServerQueriesSqlServer. Every interface member is listed here, so a
''' member added to IDbServerQueries must be added to this class as well.
''' </summary>
Class DbServerQueriesSqlServerCE : Implements IDbServerQueries

    ''' <summary>
    ''' Entries for this kind use the SqlCe prefix, in the same pattern as the Sql entries
    ''' above.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        ' This class does not inherit from DbServerQueriesSqlServer, so no Sql entry reaches it.
        ' Each text comes from a SqlCe entry or is Nothing.
        Return My.Resources.ServerQueries.SqlCeGetDatabaseName
    End Function

    ''' <summary>
    ''' Nothing here means this kind gives no query to list databases. A caller that runs the
    ''' result without a check gets no usable command.
    ''' </summary>
    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        ' Five members of this class return Nothing: GetDatabases, GetHandlers20,
        ' GetHandlersTranslated20, GetSchemasCanCreateTable and GetParamList. Every other member
        ' returns a SqlCe entry.
        Return Nothing
    End Function

    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        ' All six fields members here return entries, the same shape as in the SqlServer class.
        ' None of them needs the Nothing handling that GetDatabases needs for this kind.
        Return My.Resources.ServerQueries.SqlCeGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.SqlCeGetFieldsTranslated
    End Function

    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.SqlCeGetFieldsWithValuesQuery20
    End Function

    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.SqlCeGetFieldsWithValuesQueryTranslated20
    End Function

    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.SqlCeGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.SqlCeGetFieldsWithValuesQueryTranslated50
    End Function

    ''' <summary>
    ''' GetFieldValues returns an entry here, just as in the SqlServer and Oracle classes.
    ''' </summary>
    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.SqlCeGetFieldValues
    End Function

    ''' <summary>
    ''' Nothing for the 20 handler forms only. GetHandlers30 and GetHandlers50 return real
    ''' entries, so a caller falling back across versions must skip Nothing rather than stop at
    ''' it.
    ''' </summary>
    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        Return Nothing
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        ' For example, a caller that tries GetHandlers50, then 30, then 20 on this class gets
        ' text, text and then Nothing. On the SqlServer and Oracle classes the same sequence gives
        ' text all three times.
        Return My.Resources.ServerQueries.SqlCeGetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.SqlCeGetHandlers50
    End Function

    ''' <summary>
    ''' Nothing, matching GetHandlers20. The plain and Translated 20 forms are both absent for
    ''' this kind.
    ''' </summary>
    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return Nothing
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        ' The Translated handler forms match the plain ones: 30 and 50 have entries and 20 is
        ' Nothing. The plain and Translated results therefore agree on which numbered forms exist
        ' for this kind.
        Return My.Resources.ServerQueries.SqlCeGetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.SqlCeGetHandlersTranslated50
    End Function

    ''' <summary>
    ''' All object format members return entries here, so every object format text exists in all
    ''' three implementing classes of this file.
    ''' </summary>
    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.SqlCeGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.SqlCeGetObjectFormatList
    End Function

    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.SqlCeGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.SqlCeGetObjectsDefaultTranslated
    End Function

    ''' <summary>
    ''' Unlike the handlers, the 20 ObjectsUser forms return entries here. The handlers are the only
    ''' numbered group that loses its 20 form in this class.
    ''' </summary>
    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.SqlCeGetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.SqlCeGetObjectsUserTranslated20
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        Return My.Resources.ServerQueries.SqlCeGetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.SqlCeGetObjectsUserTranslated50
    End Function

    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.SqlCeGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.SqlCeGetObjectsWhereDefaultTranslated
    End Function

    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.SqlCeGetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.SqlCeGetObjectsWhereUserTranslated20
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        ' This class has no Overridable member. Every text it gives is fixed by the bodies written
        ' here, even for a subclass reached through the interface.
        Return My.Resources.ServerQueries.SqlCeGetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.SqlCeGetObjectsWhereUserTranslated50
    End Function

    ''' <summary>
    ''' Every parameter member returns a SqlCe entry. No parameter member returns Nothing in any of
    ''' the three classes.
    ''' </summary>
    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.SqlCeGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.SqlCeGetParametersTranslated
    End Function

    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.SqlCeGetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.SqlCeGetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.SqlCeGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.SqlCeGetParametersWithValuesQueryTranslated50
    End Function

    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.SqlCeGetProcedureFieldsTranslated
    End Function

    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.SqlCeGetQueryForColumnTranslation
    End Function

    ''' <summary>
    ''' Returns a SqlCe entry even though GetHandlers20 and GetHandlersTranslated20 return Nothing.
    ''' The event handler query and the numbered handler forms are separate members.
    ''' </summary>
    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.SqlCeGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.SqlCeGetQueryForObjectFormats
    End Function

    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.SqlCeGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.SqlCeGetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.SqlCeGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.SqlCeGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.SqlCeGetQueryForQueryListTranslated
    End Function

    ''' <summary>
    ''' Returns Nothing. Code that offers schemas for table creation has to handle a missing
    ''' query for this kind.
    ''' </summary>
    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        ' The SqlServer and Oracle classes both return entries for this member, so this class is
        ' the only one where the schemas query is Nothing.
        Return Nothing
    End Function

    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        ' Returns text even though GetSchemasCanCreateTable just above returns Nothing. For this
        ' kind, whether a query exists is decided member by member.
        Return My.Resources.ServerQueries.SqlCeSaveObjectFormat
    End Function

    ''' <summary>
    ''' Nothing, as in the other two query classes of this file.
    ''' </summary>
    Public Function GetParamList() As String Implements IDbServerQueries.GetParamList
        Return Nothing
    End Function

End Class

''' <summary>
''' Stands alone like the SqlCe class and fills every interface member. All entries use the Ora
''' prefix.
''' </summary>
Class DbServerQueriesOracle : Implements IDbServerQueries

    ''' <summary>
    ''' Unlike the SqlCe class, this one returns a real entry for GetDatabases, the 20 handler
    ''' forms and GetSchemasCanCreateTable. Only GetParamList is Nothing.
    ''' </summary>
    Public Function GetDatabaseName() As String Implements IDbServerQueries.GetDatabaseName
        ' Each Oracle entry name is Ora followed by the member name. For example, GetDatabaseName
        ' reads OraGetDatabaseName and SaveObjectFormat reads OraSaveObjectFormat.
        Return My.Resources.ServerQueries.OraGetDatabaseName
    End Function

    Public Function GetDatabases() As String Implements IDbServerQueries.GetDatabases
        ' This class reads only Ora entries and shares none with the Sql or SqlCe classes. Editing
        ' an Sql entry never changes the text this class returns.
        Return My.Resources.ServerQueries.OraGetDatabases
    End Function

    Public Function GetFields() As String Implements IDbServerQueries.GetFields
        Return My.Resources.ServerQueries.OraGetFields
    End Function

    Public Function GetFieldsTranslated() As String Implements IDbServerQueries.GetFieldsTranslated
        Return My.Resources.ServerQueries.OraGetFieldsTranslated
    End Function

    Public Function GetFieldsWithValuesQuery20() As String Implements IDbServerQueries.GetFieldsWithValuesQuery20
        Return My.Resources.ServerQueries.OraGetFieldsWithValuesQuery20
    End Function

    Public Function GetFieldsWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.OraGetFieldsWithValuesQueryTranslated20
    End Function

    Public Function GetFieldsWithValuesQuery50() As String Implements IDbServerQueries.GetFieldsWithValuesQuery50
        Return My.Resources.ServerQueries.OraGetFieldsWithValuesQuery50
    End Function

    Public Function GetFieldsWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetFieldsWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.OraGetFieldsWithValuesQueryTranslated50
    End Function

    Public Function GetFieldValues() As String Implements IDbServerQueries.GetFieldValues
        Return My.Resources.ServerQueries.OraGetFieldValues
    End Function

    Public Function GetHandlers20() As String Implements IDbServerQueries.GetHandlers20
        ' The 20 handler form has an entry here, so all six handler members return text for this
        ' class, as in the SqlServer classes.
        Return My.Resources.ServerQueries.OraGetHandlers20
    End Function

    Public Function GetHandlers30() As String Implements IDbServerQueries.GetHandlers30
        Return My.Resources.ServerQueries.OraGetHandlers30
    End Function

    Public Function GetHandlers50() As String Implements IDbServerQueries.GetHandlers50
        Return My.Resources.ServerQueries.OraGetHandlers50
    End Function

    Public Function GetHandlersTranslated20() As String Implements IDbServerQueries.GetHandlersTranslated20
        Return My.Resources.ServerQueries.OraGetHandlersTranslated20
    End Function

    Public Function GetHandlersTranslated30() As String Implements IDbServerQueries.GetHandlersTranslated30
        Return My.Resources.ServerQueries.OraGetHandlersTranslated30
    End Function

    Public Function GetHandlersTranslated50() As String Implements IDbServerQueries.GetHandlersTranslated50
        Return My.Resources.ServerQueries.OraGetHandlersTranslated50
    End Function

    Public Function GetObjectFormat() As String Implements IDbServerQueries.GetObjectFormat
        Return My.Resources.ServerQueries.OraGetObjectFormat
    End Function

    Public Function GetObjectFormatList() As String Implements IDbServerQueries.GetObjectFormatList
        Return My.Resources.ServerQueries.OraGetObjectFormatList
    End Function

    Public Function GetObjectsDefault() As String Implements IDbServerQueries.GetObjectsDefault
        Return My.Resources.ServerQueries.OraGetObjectsDefault
    End Function

    Public Function GetObjectsDefaultTranslated() As String Implements IDbServerQueries.GetObjectsDefaultTranslated
        Return My.Resources.ServerQueries.OraGetObjectsDefaultTranslated
    End Function

    Public Function GetObjectsUser20() As String Implements IDbServerQueries.GetObjectsUser20
        Return My.Resources.ServerQueries.OraGetObjectsUser20
    End Function

    Public Function GetObjectsUserTranslated20() As String Implements IDbServerQueries.GetObjectsUserTranslated20
        Return My.Resources.ServerQueries.OraGetObjectsUserTranslated20
    End Function

    Public Function GetObjectsUser50() As String Implements IDbServerQueries.GetObjectsUser50
        ' The 20 and 50 ObjectsUser forms read separate entries. No member here falls back to
        ' another member's entry when a version differs.
        Return My.Resources.ServerQueries.OraGetObjectsUser50
    End Function

    Public Function GetObjectsUserTranslated50() As String Implements IDbServerQueries.GetObjectsUserTranslated50
        Return My.Resources.ServerQueries.OraGetObjectsUserTranslated50
    End Function

    Public Function GetObjectsWhereDefault() As String Implements IDbServerQueries.GetObjectsWhereDefault
        Return My.Resources.ServerQueries.OraGetObjectsWhereDefault
    End Function

    Public Function GetObjectsWhereDefaultTranslated() As String Implements IDbServerQueries.GetObjectsWhereDefaultTranslated
        Return My.Resources.ServerQueries.OraGetObjectsWhereDefaultTranslated
    End Function

    Public Function GetObjectsWhereUser20() As String Implements IDbServerQueries.GetObjectsWhereUser20
        Return My.Resources.ServerQueries.OraGetObjectsWhereUser20
    End Function

    Public Function GetObjectsWhereUserTranslated20() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated20
        Return My.Resources.ServerQueries.OraGetObjectsWhereUserTranslated20
    End Function

    Public Function GetObjectsWhereUser50() As String Implements IDbServerQueries.GetObjectsWhereUser50
        ' These are plain functions, not Overridable. A subclass of this class could not change
        ' the text that interface callers receive for them without editing these declarations,
        ' unlike the Overridable members of the SqlServer base.
        Return My.Resources.ServerQueries.OraGetObjectsWhereUser50
    End Function

    Public Function GetObjectsWhereUserTranslated50() As String Implements IDbServerQueries.GetObjectsWhereUserTranslated50
        Return My.Resources.ServerQueries.OraGetObjectsWhereUserTranslated50
    End Function

    Public Function GetParameters() As String Implements IDbServerQueries.GetParameters
        Return My.Resources.ServerQueries.OraGetParameters
    End Function

    Public Function GetParametersTranslated() As String Implements IDbServerQueries.GetParametersTranslated
        Return My.Resources.ServerQueries.OraGetParametersTranslated
    End Function

    Public Function GetParametersWithValuesQuery20() As String Implements IDbServerQueries.GetParametersWithValuesQuery20
        Return My.Resources.ServerQueries.OraGetParametersWithValuesQuery20
    End Function

    Public Function GetParametersWithValuesQueryTranslated20() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated20
        Return My.Resources.ServerQueries.OraGetParametersWithValuesQueryTranslated20
    End Function

    Public Function GetParametersWithValuesQuery50() As String Implements IDbServerQueries.GetParametersWithValuesQuery50
        Return My.Resources.ServerQueries.OraGetParametersWithValuesQuery50
    End Function

    Public Function GetParametersWithValuesQueryTranslated50() As String Implements IDbServerQueries.GetParametersWithValuesQueryTranslated50
        Return My.Resources.ServerQueries.OraGetParametersWithValuesQueryTranslated50
    End Function

    Public Function GetProcedureFieldsTranslated() As String Implements IDbServerQueries.GetProcedureFieldsTranslated
        Return My.Resources.ServerQueries.OraGetProcedureFieldsTranslated
    End Function

    Public Function GetQueryForColumnTranslation() As String Implements IDbServerQueries.GetQueryForColumnTranslation
        Return My.Resources.ServerQueries.OraGetQueryForColumnTranslation
    End Function

    Public Function GetQueryForEventHandlers() As String Implements IDbServerQueries.GetQueryForEventHandlers
        Return My.Resources.ServerQueries.OraGetQueryForEventHandlers
    End Function

    Public Function GetQueryForObjectFormats() As String Implements IDbServerQueries.GetQueryForObjectFormats
        Return My.Resources.ServerQueries.OraGetQueryForObjectFormats
    End Function

    Public Function GetQueryForObjectFormatUpdate() As String Implements IDbServerQueries.GetQueryForObjectFormatUpdate
        Return My.Resources.ServerQueries.OraGetQueryForObjectFormatUpdate
    End Function

    Public Function GetQueryForObjectTranslation() As String Implements IDbServerQueries.GetQueryForObjectTranslation
        Return My.Resources.ServerQueries.OraGetQueryForObjectTranslation
    End Function

    Public Function GetQueryForParameterValues() As String Implements IDbServerQueries.GetQueryForParameterValues
        Return My.Resources.ServerQueries.OraGetQueryForParameterValues
    End Function

    Public Function GetQueryForQueryList() As String Implements IDbServerQueries.GetQueryForQueryList
        Return My.Resources.ServerQueries.OraGetQueryForQueryList
    End Function

    Public Function GetQueryForQueryListTranslated() As String Implements IDbServerQueries.GetQueryForQueryListTranslated
        Return My.Resources.ServerQueries.OraGetQueryForQueryListTranslated
    End Function

    Public Function GetSchemasCanCreateTable() As String Implements IDbServerQueries.GetSchemasCanCreateTable
        ' Another single direct read. With this member, the Oracle class gives text for every
        ' interface member except GetParamList.
        Return My.Resources.ServerQueries.OraGetSchemasCanCreateTable
    End Function

    Public Function SaveObjectFormat() As String Implements IDbServerQueries.SaveObjectFormat
        Return My.Resources.ServerQueries.OraSaveObjectFormat
    End Function

    ''' <summary>
    ''' Nothing, the same in all three classes of this file. GetParamList never yields text from this
    ''' file.
    ''' </summary>
    Public Function GetParamList() As String Implements IDbServerQueries.GetParamList
        Return Nothing
    End Function

End Class
