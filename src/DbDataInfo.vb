' Models column and parameter metadata for database objects, with every value stored as a string.
' DbFieldBaseInfo holds the shared metadata. It derives display and Excel types from provider data
' type properties once Connection is set, and routes the value query settings into an inner
' DbObjectInfo. DbFieldInfo turns string flags read from the database into boolean key, identity,
' nullable and computed answers. DbParameterInfo marks itself as not a field, so the context
' parameter check can match it.
Imports System.Data.OleDb

#Region "Structures"

Public Class DbFieldBaseInfo
    Implements gsqlcmd.IDbQueryBuilderField
    Implements gsqlcmd.IDbFieldBaseInfo

    ''' <summary>
    ''' Defaults to True, and only a subclass can change it through the protected setter;
    ''' DbParameterInfo sets it to False in its constructor.
    ''' </summary>
    Private _IsField As Boolean = True
    Public Property IsField As Boolean
        Get
            Return _IsField
        End Get
        Protected Set(value As Boolean)
            _IsField = value
        End Set
    End Property

    Public Property Connection As DbObjectConnection

    Public Property OrdinalPosition As String Implements gsqlcmd.IDbFieldBaseInfo.OrdinalPosition

    Public Property [DataType] As String Implements IDbFieldBaseInfo.DataType, IDbQueryBuilderField.DataType
    Public Property [MaxLength] As String Implements IDbFieldBaseInfo.MaxLength, IDbQueryBuilderField.MaxLength
    Public Property [Precision] As String Implements IDbFieldBaseInfo.Precision
    Public Property [Scale] As String Implements IDbFieldBaseInfo.Scale

    Public Property [TranslatedDescription] As String Implements gsqlcmd.IDbFieldBaseInfo.TranslatedDescription

    ''' <summary>
    ''' ValueQuerySchema, ValueQueryName and ValueQueryCode all read and write this one object, and
    ''' ValueQueryType and HasValueQuery read its ObjectType.
    ''' </summary>
    Private ValueQueryObjectInfo As New DbObjectInfo

    Public Property [ValueQuerySchema] As String Implements gsqlcmd.IDbFieldBaseInfo.ValueQuerySchema
        Get
            Return ValueQueryObjectInfo.ObjectSchema
        End Get
        Set(value As String)
            ValueQueryObjectInfo.ObjectSchema = value
        End Set
    End Property
    Public Property [ValueQueryName] As String Implements gsqlcmd.IDbFieldBaseInfo.ValueQueryName
        Get
            Return ValueQueryObjectInfo.ObjectName
        End Get
        Set(value As String)
            ValueQueryObjectInfo.ObjectName = value
        End Set
    End Property
    Public Property [ValueQueryCode] As String Implements gsqlcmd.IDbFieldBaseInfo.ValueQueryCode
        Get
            Return ValueQueryObjectInfo.ObjectCode
        End Get
        Set(value As String)
            ValueQueryObjectInfo.ObjectCode = value
        End Set
    End Property

    Public ReadOnly Property [ValueQueryType] As gsqlcmd.DbObjectType Implements gsqlcmd.IDbFieldBaseInfo.ValueQueryType
        Get
            Return ValueQueryObjectInfo.ObjectType
        End Get
    End Property

    Public Property SkipSelect As Boolean = False Implements gsqlcmd.IDbQueryBuilderField.SkipSelect

    Private _Name As String
    Public Property [Name] As String Implements IDbFieldBaseInfo.Name, IDbQueryBuilderField.Name
        Get
            ' The getter strips one leading "@" so parameter names read without their prefix, for
            ' example "@Id" returns "Id", while the setter keeps the raw value.
            If Left(_Name, 1) = "@" Then
                Return _Name.Substring(1)
            End If
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Private _TranslatedName As String
    Public Property [TranslatedName] As String Implements gsqlcmd.IDbFieldBaseInfo.TranslatedName
        Get
            ' Falls back to Name, so an unset translation still yields the name without its "@"
            ' prefix.
            If String.IsNullOrEmpty(_TranslatedName) Then Return Name
            Return _TranslatedName
        End Get
        Set(value As String)
            _TranslatedName = value
        End Set
    End Property

    Public ReadOnly Property DisplayDataType As String
        Get
            ' Uses the raw DataType text when no type properties are available, for example when
            ' Connection is not set.
            If DataTypeProperties Is Nothing Then
                Return Me.DataType
            Else
                Return DataTypeProperties.FormatDataType(Me.MaxLength, Me.Precision, Me.Scale)
            End If
        End Get
    End Property

    Public ReadOnly Property ExcelDataType As DbExcelType
        Get
            If DataTypeProperties Is Nothing Then
                Return DbExcelType.VariantType
            Else
                Return DataTypeProperties.ExcelType
            End If
        End Get
    End Property


    Private _DataTypeProperties As DbDataTypeProperties
    Public ReadOnly Property DataTypeProperties As DbDataTypeProperties Implements IDbQueryBuilderField.DataTypeProperties
        Get
            ' The lookup result is cached on first access with a Connection, so later changes to
            ' DataType, MaxLength, Precision, Scale or Connection do not refresh it. A Nothing
            ' result is not cached, so the lookup runs again on the next access.
            If _DataTypeProperties Is Nothing Then
                If Connection Is Nothing Then Return Nothing
                _DataTypeProperties = DbDataTypes.GetDataTypeProperties(Connection.Provider, Me.DataType, Me.MaxLength, Me.Precision, Me.Scale)
            End If
            Return _DataTypeProperties
        End Get
    End Property


    Public ReadOnly Property HasValueQuery As Boolean
        Get
            Return Not Me.ValueQueryType.IsEmpty
        End Get
    End Property

    Public ReadOnly Property CharacterMaxLength As Integer
        Get
            ' Parses with the invariant culture, so "50" gives 50 and "-1" gives -1. A non-numeric
            ' value such as "max" gives 0, the same as an empty one.
            If String.IsNullOrEmpty(MaxLength) Then Return 0
            Dim IntMaxLength As Integer
            If Integer.TryParse(MaxLength, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, IntMaxLength) Then
                Return IntMaxLength
            End If
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property IsContextParameter As Boolean Implements IDbQueryBuilderField.IsContextParameter
        Get
            ' Fields never count as context parameters. A parameter name is matched
            ' case-insensitively as a whole word in the list, because the list and the name are
            ' padded with spaces, so "SheetName" matches but "Sheet" does not.
            If _IsField Then Return False
            If " datalanguage sheetname databasename tablename columnname eventname cellvalue ".IndexOf(" " & Me.Name & " ", StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            Return True
        End Get
    End Property

    Private _ParameterMode As String
    Public Property [ParameterMode] As String Implements IDbFieldBaseInfo.ParameterMode
        Get
            ' The mode is returned upper-cased, and IsInputParameter and IsOutputParameter test it
            ' by substring.
            Return UCase(_ParameterMode)
        End Get
        Set(value As String)
            _ParameterMode = value
        End Set
    End Property

    Public ReadOnly Property IsInputParameter As Boolean
        Get
            ' A parameter with no mode counts as input. Any mode containing "IN" counts as input,
            ' so "INOUT" is both input and output, while "OUT" alone is not input.
            If String.IsNullOrEmpty(Me.ParameterMode) Then Return True
            If Me.ParameterMode.IndexOf("IN", StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            Return True
        End Get
    End Property

    Public ReadOnly Property IsOutputParameter As Boolean Implements IDbQueryBuilderField.IsOutputParameter
        Get
            ' A parameter with no mode is not output. "OUT" and "INOUT" both count because the
            ' test is a substring search.
            If String.IsNullOrEmpty(Me.ParameterMode) Then Return False
            If Me.ParameterMode.IndexOf("OUT", StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            Return True
        End Get
    End Property

    Private _HasValueNames As Boolean
    Public Property [HasValueNames] As Boolean Implements IDbFieldBaseInfo.HasValueNames
        Get
            Return _HasValueNames
        End Get
        Set(value As Boolean)
            _HasValueNames = value
        End Set
    End Property
    ''' <summary>
    ''' Does nothing here, and derived classes may override it.
    ''' </summary>
    Public Overridable Sub SetValues(values As System.Collections.Generic.IList(Of System.Collections.Generic.KeyValuePair(Of String, Object))) Implements IDbFieldBaseInfo.SetValues
    End Sub

    ''' <summary>
    ''' These base defaults (not a key, not identity, nullable, not computed) are what
    ''' DbParameterInfo reports, because only DbFieldInfo overrides them.
    ''' </summary>
    Public Overridable ReadOnly Property IsPrimaryKey As Boolean Implements IDbQueryBuilderField.IsPrimaryKey
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsIdentity As Boolean Implements IDbQueryBuilderField.IsIdentity
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsNullable As Boolean Implements IDbQueryBuilderField.IsNullable
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property IsComputed As Boolean Implements IDbQueryBuilderField.IsComputed
        Get
            Return False
        End Get
    End Property

End Class


Public Class DbFieldInfo
    Inherits DbFieldBaseInfo
    Implements gsqlcmd.IDbFieldInfo

    Public Property [ColumnDefault] As String Implements gsqlcmd.IDbFieldInfo.ColumnDefault

    ''' <summary>
    ''' These private string flags fill the IDbFieldInfo members and are reached only through that
    ''' interface. The public boolean overrides interpret them with DbSqlHelper.GetBooleanValue.
    ''' </summary>
    Private Property [DbIsNullable] As String Implements gsqlcmd.IDbFieldInfo.IsNullable
    Private Property [DbIsIdentity] As String Implements gsqlcmd.IDbFieldInfo.IsIdentity
    Private Property [DbIsComputed] As String Implements gsqlcmd.IDbFieldInfo.IsComputed
    Private Property [DbIsPrimaryKey] As String Implements gsqlcmd.IDbFieldInfo.IsPrimaryKey

    Public Property [IsFormulaColumn] As Boolean

    Public Overrides ReadOnly Property IsPrimaryKey As Boolean
        Get
            Return DbSqlHelper.GetBooleanValue(Me.DbIsPrimaryKey)
        End Get
    End Property

    Public Overrides ReadOnly Property IsIdentity As Boolean
        Get
            Return DbSqlHelper.GetBooleanValue(Me.DbIsIdentity)
        End Get
    End Property

    Public Overrides ReadOnly Property IsNullable As Boolean
        Get
            ' A column counts as nullable unless its flag is present and reads as false, so a
            ' missing flag means nullable.
            If Not [String].IsNullOrEmpty(Me.DbIsNullable) AndAlso Not DbSqlHelper.GetBooleanValue(Me.DbIsNullable) Then Return False
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsComputed As Boolean
        Get
            Return DbSqlHelper.GetBooleanValue(Me.DbIsComputed)
        End Get
    End Property

End Class

Public Class DbParameterInfo
    Inherits DbFieldBaseInfo
    Implements gsqlcmd.IDbParameterInfo

    ''' <summary>
    ''' Clearing IsField lets IsContextParameter match this parameter's name.
    ''' </summary>
    Public Sub New()
        Me.IsField = False
    End Sub


End Class


#End Region

#Region "ParameterModes"

#Region "IDbQueryBuilder"


#End Region

#Region "'IDbQueryBuilderValues"

#End Region

#End Region
