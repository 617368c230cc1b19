''' <summary>
''' Classifies an object type, held as a name string, and derives which features that type supports.
''' Each kind check in DbObjectType passes the stored name to a shared check in DbObjectTypeHelper,
''' which matches it against fixed keywords or name lists while ignoring case. The capability
''' properties then combine those kind checks with OrElse, and a getter that reaches no Return
''' yields False. The name and an optional change callback are the only state. The callback is
''' supplied only through the two-argument constructor and runs when the name is set to a value that
''' differs other than by case.
''' </summary>
Public Class DbObjectType

    ''' <summary>
    ''' Compares type names ignoring case; two types with null names are equal.
    ''' </summary>
    Public Shared Function Equals(typeA As DbObjectType, typeB As DbObjectType) As Boolean
        ' Nothing instances are checked before TypeName is read, so the comparison never
        ' dereferences Nothing. A Nothing reference and an instance whose name is Nothing are not
        ' equal.
        If typeA Is Nothing AndAlso typeB Is Nothing Then Return True
        If typeA Is Nothing OrElse typeB Is Nothing Then Return False
        Return String.Equals(typeA.TypeName, typeB.TypeName, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub New()
        ' Blank.
    End Sub

    Public Sub New(ByVal typeName As String)
        ' This goes through the setter, but no handler exists yet, so nothing is raised. Passing
        ' Nothing leaves the field as Nothing, because the two Nothing values compare as equal.
        Me.TypeName = typeName
    End Sub

    ''' <summary>
    ''' Stores the name without invoking the handler, so a type created with a name does not
    ''' trigger it during construction.
    ''' </summary>
    Public Sub New(ByVal typeName As String, typeChangedHandler As Action)
        _TypeName = typeName
        TypeChanged = typeChangedHandler
    End Sub

    Public Overrides Function ToString() As String
        ' Returns Nothing for a type built with the parameterless constructor.
        Return TypeName
    End Function

    ''' <summary>
    ''' Set only by the two-argument constructor, so types built any other way never notify.
    ''' </summary>
    Private TypeChanged As Action


    Private _TypeName As String

    Public Property TypeName As String
        Get
            Return _TypeName
        End Get
        Set(value As String)
            ' A change in case alone, e.g. "http" to "HTTP", is ignored and raises no
            ' notification.
            If Not String.Equals(value, _TypeName, StringComparison.OrdinalIgnoreCase) Then
                ' The field is updated before the handler runs, so the handler already sees the
                ' new name through TypeName and every Is property.
                _TypeName = value
                If TypeChanged IsNot Nothing Then TypeChanged.Invoke()
            End If
        End Set
    End Property


    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' This is True for both Nothing and "". Those two still compare as different in the
            ' setter, so changing Nothing to "" raises the handler while IsEmpty stays True.
            Return String.IsNullOrEmpty(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsQueryListSupported() As Boolean
        Get
            ' Getters that reach no Return yield False. An empty type counts as supporting
            ' query lists and metadata, but not command values or fields.
            If IsDbObject _
                OrElse IsDbCode _
                OrElse IsOData _
                OrElse IsEmpty _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsMetadataSupported() As Boolean
        Get
            If IsDbObject _
                OrElse IsDbCode _
                OrElse IsOData _
                OrElse IsHttp _
                OrElse IsText _
                OrElse IsEmpty _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsCommandValuesSupported() As Boolean
        Get
            ' Unlike the query list, metadata and field checks, this also accepts the command and
            ' macro types and rejects an empty type.
            If IsDbObject _
                OrElse IsDbCode _
                OrElse IsOData _
                OrElse IsHttp _
                OrElse IsText _
                OrElse IsRunCmd _
                OrElse IsRunMacro _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsFieldsSupported() As Boolean
        Get
            ' Command, macro and empty types give False here.
            If IsDbObject _
                OrElse IsDbCode _
                OrElse IsOData _
                OrElse IsHttp _
                OrElse IsText _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsParametersSupported() As Boolean
        Get
            ' Entity sets accept parameters, but IsParameterInfoSupported below excludes them.
            If IsDbRoutine _
                OrElse IsODataFunctionImport _
                OrElse IsODataEntitySet _
                OrElse IsDbCode _
                OrElse IsHttp _
                OrElse IsText _
                OrElse IsRunCmd _
                OrElse IsRunMacro _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsParameterInfoSupported() As Boolean
        Get
            ' Compared with IsParametersSupported, entity sets, command types and macro types are
            ' dropped here.
            If IsDbRoutine _
                OrElse IsODataFunctionImport _
                OrElse IsDbCode _
                OrElse IsHttp _
                OrElse IsText _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsObjectCodeSupported() As Boolean
        Get
            ' Plain database objects and both OData kinds give False, so only code, HTTP, text,
            ' command and macro types qualify.
            If IsDbCode _
                OrElse IsHttp _
                OrElse IsText _
                OrElse IsRunCmd _
                OrElse IsRunMacro _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsMenuSeparator As Boolean
        Get
            ' These delegate to exact keyword matches, so for example "MenuSeparator" matches but
            ' "MENU SEPARATOR" does not.
            Return DbObjectTypeHelper.IsMenuSeparator(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsRunRefresh As Boolean
        Get
            ' No capability property in this class uses this check.
            Return DbObjectTypeHelper.IsRunRefresh(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsRunMacro As Boolean
        Get
            Return DbObjectTypeHelper.IsRunMacro(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsRunCmd As Boolean
        Get
            Return DbObjectTypeHelper.IsRunCmd(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsQueryTableSupported() As Boolean
        Get
            ' Every type other than text and web types returns True, including empty and
            ' unrecognised names.
            If IsText OrElse IsWeb Then Return False
            Return True
        End Get
    End Property


    Public ReadOnly Property IsText() As Boolean
        Get
            Return DbObjectTypeHelper.IsText(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsHttp() As Boolean
        Get
            Return DbObjectTypeHelper.IsHttp(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsDbCode() As Boolean
        Get
            Return DbObjectTypeHelper.IsDbCode(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsDbComplexSelect() As Boolean
        Get
            ' Matches the "query" keyword through IsDbComplexQuery. Only IsDb uses it, so a query
            ' type does not count as a database object.
            Return DbObjectTypeHelper.IsDbComplexQuery(_TypeName)
        End Get
    End Property


    '
    ' DbObjects
    '

    Public ReadOnly Property IsDbTable() As Boolean
        Get
            ' The helper uppercases the name, so "base table", "Base Table" and "TABLE" all count
            ' as a table.
            Return DbObjectTypeHelper.IsDbTable(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsDbView() As Boolean
        Get
            Return DbObjectTypeHelper.IsDbView(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsDbTableOrView() As Boolean
        Get
            ' If neither check is True, the getter falls through and returns False.
            If IsDbTable _
                OrElse IsDbView _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsDbRoutine() As Boolean
        Get
            ' Routines cover procedures and the three function kinds listed in the helper.
            Return DbObjectTypeHelper.IsDbRoutine(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsODataEntitySet() As Boolean
        Get
            Return DbObjectTypeHelper.IsODataEntitySet(_TypeName)
        End Get
    End Property

    Public ReadOnly Property IsODataFunctionImport() As Boolean
        Get
            Return DbObjectTypeHelper.IsODataFunctionImport(_TypeName)
        End Get
    End Property

    ' Sql:
    '   Table, View
    '   Function..., Procedure
    Public ReadOnly Property IsDbObject() As Boolean
        Get
            ' Covers tables, views and routines only; IsDb also includes complex queries and
            ' code.
            If IsDbTableOrView _
                OrElse IsDbRoutine _
            Then Return True
        End Get
    End Property

    '
    ' Virtual types
    '

    Public ReadOnly Property IsOData() As Boolean
        Get
            ' An entity set or a function import counts as OData. Both also count as web below, so
            ' OData types never support query tables.
            If IsODataEntitySet _
                OrElse IsODataFunctionImport _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsDb() As Boolean
        Get
            ' IsDb is wider than IsDbObject: for example, "code" gives True here but False for
            ' IsDbObject.
            If IsDbTableOrView _
                OrElse IsDbRoutine _
                OrElse IsDbComplexSelect _
                OrElse IsDbCode _
            Then Return True
        End Get
    End Property

    Public ReadOnly Property IsWeb() As Boolean
        Get
            ' Web covers HTTP and both OData kinds; text is not web.
            If IsHttp _
                OrElse IsODataEntitySet _
                OrElse IsODataFunctionImport _
            Then Return True
        End Get
    End Property

End Class


''' <summary>
''' The constructor is private and the class cannot be inherited, so callers use only its shared
''' members and constants.
''' </summary>
Friend NotInheritable Class DbObjectTypeHelper

Private Sub New()
End Sub

    ''' <summary>
    ''' The checks below compare these keywords ignoring case.
    ''' </summary>
    Friend Const KeywordHttp = "http"
    Friend Const KeywordText = "text"
    Friend Const KeywordDbCode = "code"
    Friend Const KeywordDbQuery = "query"
    Friend Const KeywordMenuSeparator As String = "MENUSEPARATOR"
    Friend Const KeywordRunRefresh = "REFRESH"
    Friend Const KeywordRunMacro = "MACRO"
    Friend Const KeywordRunCmd = "CMD"

    '
    ' Virtual types.
    '

    Friend Shared Function IsHttp(ByVal objectType As String) As Boolean
        ' The keyword is never Nothing, so a Nothing objectType always gives False here and in the
        ' keyword checks below.
        Return String.Equals(objectType, KeywordHttp, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Shared Function IsText(ByVal objectType As String) As Boolean
        Return String.Equals(objectType, KeywordText, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Shared Function IsDbCode(ByVal objectType As String) As Boolean
        Return String.Equals(objectType, KeywordDbCode, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Shared Function IsDbComplexQuery(ByVal objectType As String) As Boolean
        Return String.Equals(objectType, KeywordDbQuery, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Shared Function IsMenuSeparator(ByVal objectType As String) As Boolean
        Return String.Equals(objectType, KeywordMenuSeparator, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Shared Function IsRunRefresh(ByVal objectType As String) As Boolean
        Return String.Equals(objectType, KeywordRunRefresh, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Shared Function IsRunMacro(ByVal objectType As String) As Boolean
        Return String.Equals(objectType, KeywordRunMacro, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Shared Function IsRunCmd(ByVal objectType As String) As Boolean
        Return String.Equals(objectType, KeywordRunCmd, StringComparison.OrdinalIgnoreCase)
    End Function


    '
    ' DbObjects
    '

    Friend Shared Function IsDbTable(ByVal objectType As String) As Boolean
        ' A Nothing type matches no case, so these checks return False for it.
        Select Case UCase(objectType)
            Case "TABLE", "BASE TABLE"
                Return True
        End Select
    End Function

    Friend Shared Function IsDbView(ByVal objectType As String) As Boolean
        ' Only the exact word is accepted; "VIEWS" or " VIEW" with a leading space gives False.
        Select Case UCase(objectType)
            Case "VIEW"
                Return True
        End Select
    End Function

    Friend Shared Function IsDbFunction(ByVal objectType As String) As Boolean
        ' Procedures are not functions here, so "PROCEDURE" gives False.
        Select Case UCase(objectType)
            ' The same function names appear in IsDbRoutine; update both lists when adding a
            ' kind.
            Case "FUNCTION", "FUNCTION_SCALAR", "FUNCTION_TABLE"
                Return True
        End Select
    End Function

    Friend Shared Function IsDbRoutine(ByVal objectType As String) As Boolean
        ' For example, "function_table" becomes "FUNCTION_TABLE" and matches, giving True.
        Select Case UCase(objectType)
            ' Unlike IsDbFunction, this also counts procedures.
            Case "PROCEDURE", "FUNCTION", "FUNCTION_SCALAR", "FUNCTION_TABLE"
                Return True
        End Select
    End Function

    Friend Shared Function IsODataEntitySet(ByVal objectType As String) As Boolean
        ' Compared as a single word, so "EntitySet" matches while "ENTITY SET" does not.
        Select Case UCase(objectType)
            Case "ENTITYSET"
                Return True
        End Select
    End Function

    Friend Shared Function IsODataFunctionImport(ByVal objectType As String) As Boolean
        ' "FunctionImport" is distinct from the routine names, so it never counts as a database
        ' routine.
        Select Case UCase(objectType)
            Case "FUNCTIONIMPORT"
                Return True
        End Select
    End Function

End Class
