''' <summary>
''' Input object, like text, HTTP etc.
''' </summary>
Public Class DbObjectInfo
    Implements IDbObjectInfo


#Region " Cached data "

    ''' <summary>
    ''' FixSchemaAndName, SetQueryObject and CopyFromObjectInfo write these fields directly. They
    ''' bypass the property setters, with their change checks and change calls.
    ''' </summary>
    Private _ObjectSchema As String
    Private _ObjectName As String
    Private _ObjectCode As String
    ''' <summary>
    ''' The type object is created with FixSchemaAndName passed as a delegate. This lets the schema
    ''' and name split be run again from the type side, not only from the ObjectName setter.
    ''' </summary>
    Private _ObjectType As New DbObjectType(Nothing, AddressOf FixSchemaAndName)

    ''' <summary>
    ''' When this is not empty, the TranslatedName getter returns it as it is and skips all computed
    ''' naming. Setting it to Nothing or an empty string brings the computed value back.
    ''' </summary>
    Private _TranslatedName As String

    Public Property TranslatedDescription As String Implements IDbObjectInfo.TranslatedDescription
    Public Property TranslatedComment As String Implements IDbObjectInfo.TranslatedComment
    Public Property EditProcedureType As String Implements IDbObjectInfo.EditProcedureType
    Public Property InsertProcedure As String Implements IDbObjectInfo.InsertProcedure
    Public Property UpdateProcedure As String Implements IDbObjectInfo.UpdateProcedure
    Public Property DeleteProcedure As String Implements IDbObjectInfo.DeleteProcedure

#End Region

#Region " Constructor "

    Public Sub New()
        ' blank
    End Sub

    ''' <summary>
    ''' Derived classes override this hook. Each setter calls it only after a real change, and
    ''' SetQueryObject and CopyFromObjectInfo call it after writing fields. The base class does
    ''' nothing here.
    ''' </summary>
    Protected Overridable Sub QueryObjectChanged()
        ' blank
    End Sub

#End Region

#Region " IObjectInfo.ObjectType "

    Public ReadOnly Property ObjectType() As DbObjectType Implements IDbObjectInfo.ObjectType
        Get
            Return _ObjectType
        End Get
    End Property

    ''' <summary>
    ''' This is Nothing when no type name is set. OData type names keep their case, and any other
    ''' type name is lowercased, so a type name of "TABLE" gives "table".
    ''' </summary>
    Public ReadOnly Property TranslatedType() As String _
        Implements IDbObjectInfo.TranslatedType
        Get
            If _ObjectType.TypeName Is Nothing Then Return Nothing

            If _ObjectType.IsOData Then Return _ObjectType.TypeName
            Return ObjectType.TypeName.ToLowerInvariant
        End Get
    End Property

#End Region

#Region " IObjectInfo.ObjectSchema "

    ''' <summary>
    ''' </summary>
    ''' <remarks>
    ''' This property is initialized from <see cref="ObjectName"/> setter.
    ''' </remarks>
    Public Property ObjectSchema() As String Implements IDbObjectInfo.ObjectSchema
        Get
            Return _ObjectSchema
        End Get
        Set(value As String)
            ' The comparison ignores case. Changing only the casing, for example "dbo" to "DBO",
            ' keeps the old stored value and raises no change call.
            If Not String.Equals(_ObjectSchema, value, StringComparison.OrdinalIgnoreCase) Then
                _ObjectSchema = value

                ' Fire data changed event.
                QueryObjectChanged()
            End If
        End Set
    End Property

#End Region

#Region " IObjectInfo.ObjectName "

    ''' <summary>
    ''' </summary>
    ''' <remarks>
    ''' Setter initializes <see cref="ObjectSchema"/> property. 
    ''' </remarks>
    Public Property ObjectName() As String Implements IDbObjectInfo.ObjectName
        Get
            Return _ObjectName
        End Get
        Set(value As String)
            ' Like the schema, the name is compared ignoring case. On a real change,
            ' FixSchemaAndName runs before QueryObjectChanged, so an override sees schema and name
            ' already split and the HTTP code already extracted.
            If Not String.Equals(_ObjectName, value, StringComparison.OrdinalIgnoreCase) Then
                _ObjectName = value
                FixSchemaAndName()

                ' Fire data changed event.
                QueryObjectChanged()
            End If
        End Set
    End Property

#End Region

#Region " IObjectInfo.ObjectCode "

    Public Property ObjectCode() As String Implements IDbObjectInfo.ObjectCode
        Get
            Return _ObjectCode
        End Get
        Set(value As String)
            ' Unlike the name and schema, the code is compared with case, so a change in casing
            ' alone is stored and raises the change call.
            If Not String.Equals(_ObjectCode, value, StringComparison.Ordinal) Then
                _ObjectCode = value

                ' Fire data changed event.
                QueryObjectChanged()
            End If
        End Set
    End Property

#End Region

#Region " IObjectInfo.SetQueryObject "

    ''' <summary>
    ''' DbSqlHelper.ParseQueryObject fills the schema and name fields by reference. This skips the
    ''' ObjectName setter, so FixSchemaAndName does not run, and QueryObjectChanged is called even
    ''' if nothing changed.
    ''' </summary>
    Public Sub SetQueryObject(ByVal queryObject As String)
        DbSqlHelper.ParseQueryObject(queryObject, _ObjectSchema, _ObjectName)

        ' Fire data changed event.
        QueryObjectChanged()
    End Sub

#End Region

#Region " IObjectInfo.TranslatedName "

    Public Property TranslatedName() As String _
        Implements IDbObjectInfo.TranslatedName

        Get
            ' Some researched types have assigned 'Schema.Table' value directly.
            If Not String.IsNullOrEmpty(_TranslatedName) Then Return _TranslatedName

            ' An empty name is returned as it is, whether Nothing or an empty string, before any
            ' type checks run.
            If String.IsNullOrEmpty(ObjectName) Then Return ObjectName

            If ObjectType.IsHttp Then

                ' Check for ASPX execute command ending with object name.
                If ObjectName.IndexOf("?"c) > 0 AndAlso ObjectName.IndexOf("http", StringComparison.Ordinal) > 0 Then

                    ' Use correct behavor to show just real table name.
                    Return ObjectName.Substring(0, ObjectName.IndexOf("?"c))
                End If

                Return ObjectName
            End If

            ' Only database and OData types join schema and name: schema "dbo" with name "Orders"
            ' gives "dbo.Orders". Every other type falls through to the bare name.
            If String.IsNullOrEmpty(_ObjectSchema) Then Return ObjectName

            If ObjectType.IsOData Then Return _ObjectSchema & "." & _ObjectName
            If ObjectType.IsDbObject Then Return _ObjectSchema & "." & _ObjectName

            Return ObjectName
        End Get
        Set(ByVal value As String)
            _TranslatedName = value

            ' Do not call QueryObjectChanged from here.
            ' Just alert this value may have changed, but do not 
            ' change internal structures as it may lead to circulation.
        End Set
    End Property

#End Region

#Region " Schema name translations "

    Private Sub FixSchemaAndName()
        If String.IsNullOrEmpty(_ObjectName) Then Return

        ' Change type to HTTP command automatically if not specified.
        If ObjectType.TypeName Is Nothing AndAlso _
           String.IsNullOrEmpty(ObjectSchema) AndAlso String.IsNullOrEmpty(ObjectCode) Then

            ' Check if we have HTTP inside.
            Dim httpQuery As String = GetHttpObjectQuery(_ObjectName)
            If Not String.IsNullOrEmpty(httpQuery) Then _ObjectType.TypeName = "HTTP"
        End If

        ' SchemaName may contain 'http://machine-name/' + ObjectCode
        If ObjectType.IsHttp AndAlso String.IsNullOrEmpty(_ObjectCode) Then
            Dim httpQuery = GetHttpObjectQuery(_ObjectName)
            If Not String.IsNullOrEmpty(httpQuery) Then
                _ObjectCode = httpQuery
                _ObjectName = GetHttpObjectName(_ObjectName)
                _ObjectSchema = _ObjectType.TypeName.ToUpperInvariant
            End If

            ' Process others, split schema and object names.
        ElseIf String.IsNullOrEmpty(_ObjectSchema) AndAlso _
            (ObjectType.IsDbObject OrElse ObjectType.IsOData) Then

            Dim schemaName As String = DbSqlHelper.GetObjectSchema(_ObjectName)
            Dim objectOnlyName As String = DbSqlHelper.GetObjectName(_ObjectName)

            If Not String.IsNullOrEmpty(schemaName) Then
                _ObjectSchema = schemaName
                _ObjectName = objectOnlyName
            End If
        End If
    End Sub

    Private Shared Function GetHttpObjectQuery(ByVal queryObject As String) As String
        If String.IsNullOrEmpty(queryObject) Then Return Nothing
        If queryObject.IndexOf("http", StringComparison.Ordinal) < 0 Then Return Nothing

        ' Look inside "TEMPLATE=http://..." part.
        If queryObject.IndexOf("=http://", StringComparison.Ordinal) >= 0 Then
            Return queryObject.Substring(queryObject.IndexOf("=http://", StringComparison.Ordinal) + 1)
        End If

        ' Look inside "TEMPLATE=https://..." part. 
        If queryObject.IndexOf("=https://", StringComparison.Ordinal) >= 0 Then
            Return queryObject.Substring(queryObject.IndexOf("=https://", StringComparison.Ordinal) + 1)
        End If

        If queryObject.StartsWith("http://", StringComparison.Ordinal) Then Return queryObject
        If queryObject.StartsWith("https://", StringComparison.Ordinal) Then Return queryObject

        Return Nothing
    End Function

    ''' <summary>
    ''' This returns the text before the first "=http", which also matches "=https". When that
    ''' marker is absent, the input is returned unchanged, so the name survives.
    ''' </summary>
    Private Shared Function GetHttpObjectName(ByVal queryObject As String) As String
        If String.IsNullOrEmpty(queryObject) Then Return queryObject
        If queryObject.IndexOf("=http", StringComparison.Ordinal) < 0 Then Return queryObject

        ' Look inside "TEMPLATE=http://..." part.
        Return queryObject.Substring(0, queryObject.IndexOf("=http", StringComparison.Ordinal))
    End Function

    ''' <summary>
    ''' This returns the text after the first "=" ("T=select 1" gives "select 1"). It returns
    ''' Nothing when "=" is missing, comes first, comes last, or is followed by a space ("a = b").
    ''' The check for last position keeps the two-character Substring in range.
    ''' </summary>
    Private Shared Function GetDbCodeQuery(ByVal queryObject As String) As String
        If String.IsNullOrEmpty(queryObject) Then Return queryObject

        ' Look inside "TEMPLATE=select..." part. 
        Dim equalIndex = queryObject.IndexOf("="c)
        If equalIndex <= 0 OrElse equalIndex = queryObject.Length - 1 Then Return Nothing

        If queryObject.Substring(equalIndex, 2) = "= " Then Return Nothing
        Return queryObject.Substring(equalIndex + 1)
    End Function

    ''' <summary>
    ''' This is the counterpart of GetDbCodeQuery, with the same rules. It returns the part before
    ''' "=" ("T"), or the whole input in each case where GetDbCodeQuery gives Nothing.
    ''' </summary>
    Private Shared Function GetDbCodeName(ByVal queryObject As String) As String
        If String.IsNullOrEmpty(queryObject) Then Return queryObject

        ' Look inside "TEMPLATE=select..." part. 
        Dim equalIndex = queryObject.IndexOf("="c)
        If equalIndex <= 0 OrElse equalIndex = queryObject.Length - 1 Then Return queryObject

        If queryObject.Substring(equalIndex, 2) = "= " Then Return queryObject
        Return queryObject.Substring(0, equalIndex)
    End Function

#End Region

#Region " Clone object "

    ''' <summary>
    ''' A Nothing argument is ignored. The procedure and translated properties are always copied,
    ''' and TranslatedName goes through its setter, which raises no change call. Schema, name, code
    ''' and type are copied only when they differ, and are written directly so that the stored value
    ''' is not split or reinterpreted. After that, a single change call is made.
    ''' </summary>
    Public Sub CopyFromObjectInfo(objectInfo As IDbObjectInfo) Implements IDbObjectInfo.CopyFromObjectInfo
        If objectInfo Is Nothing Then Return

        With objectInfo
            Me.InsertProcedure = .InsertProcedure
            Me.UpdateProcedure = .UpdateProcedure
            Me.DeleteProcedure = .DeleteProcedure
            Me.EditProcedureType = .EditProcedureType
            Me.TranslatedName = .TranslatedName
            Me.TranslatedDescription = .TranslatedDescription
            Me.TranslatedComment = .TranslatedComment

            ' Avoid overwriting current ObjectName which is usually assigned differently:
            ' Sql: object names typically 'Schema.Name'; 
            ' OData: used ObjectName w/o schema because of multiple namespaces.
            ' Text: file name.
            ' COM reflection: class name. 
            If Not EqualSchemaNameTypeCode(Me, objectInfo) Then
                Me._ObjectSchema = objectInfo.ObjectSchema
                Me._ObjectName = objectInfo.ObjectName
                Me._ObjectCode = objectInfo.ObjectCode
                Me.ObjectType.TypeName = .ObjectType.TypeName

                QueryObjectChanged()
            End If
        End With
    End Sub

#End Region


    ''' <summary>
    ''' Both Nothing counts as equal, and only one Nothing counts as unequal. Otherwise it needs the
    ''' same name, schema and type per EqualSchemaNameType, plus the same code compared with case.
    ''' The ObjectCode setter also compares with case.
    ''' </summary>
    Public Shared Function EqualSchemaNameTypeCode(objA As IDbObjectInfo, objB As IDbObjectInfo) As Boolean
        If objA Is Nothing AndAlso objB Is Nothing Then Return True
        If objA Is Nothing OrElse objB Is Nothing Then Return False

        If Not EqualSchemaNameType(objA, objB) _
            OrElse Not String.Equals(objA.ObjectCode, objB.ObjectCode, StringComparison.Ordinal) Then

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The name is compared with case here, although the ObjectName setter ignores case. The schema
    ''' and type are then checked by EqualSchemaType.
    ''' </summary>
    Public Shared Function EqualSchemaNameType(objA As IDbObjectInfo, objB As IDbObjectInfo) As Boolean
        If objA Is Nothing AndAlso objB Is Nothing Then Return True
        If objA Is Nothing OrElse objB Is Nothing Then Return False

        If Not String.Equals(objA.ObjectName, objB.ObjectName, StringComparison.Ordinal) _
            OrElse Not EqualSchemaType(objA, objB) Then

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The schemas must both be Nothing or be equal with case. Nothing against an empty string
    ''' counts as different.
    ''' </summary>
    Public Shared Function EqualSchemaName(objA As IDbObjectInfo, objB As IDbObjectInfo) As Boolean
        If objA Is Nothing AndAlso objB Is Nothing Then Return True
        If objA Is Nothing OrElse objB Is Nothing Then Return False

        If Not String.Equals(objA.ObjectName, objB.ObjectName, StringComparison.Ordinal) Then Return False
        If objA.ObjectSchema Is Nothing AndAlso objB.ObjectSchema Is Nothing Then Return True
        If objA.ObjectSchema IsNot Nothing AndAlso objB.ObjectSchema IsNot Nothing _
            AndAlso String.Equals(objA.ObjectSchema, objB.ObjectSchema, StringComparison.Ordinal) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' The types must be equal by DbObjectType.Equals. When only one side has a schema, the objects
    ''' still match if that schema equals its own type name, ignoring case. For example, schema
    ''' Nothing against schema "HTTP" with type "HTTP" matches, which is the schema FixSchemaAndName
    ''' assigns to HTTP objects.
    ''' </summary>
    Public Shared Function EqualSchemaType(objA As IDbObjectInfo, objB As IDbObjectInfo) As Boolean
        If objA Is Nothing AndAlso objB Is Nothing Then Return True
        If objA Is Nothing OrElse objB Is Nothing Then Return False

        If Not DbObjectType.Equals(objA.ObjectType, objB.ObjectType) Then Return False
        If objA.ObjectSchema Is Nothing AndAlso objB.ObjectSchema Is Nothing Then Return True

        If objA.ObjectSchema IsNot Nothing AndAlso objB.ObjectSchema IsNot Nothing Then
            Return String.Equals(objA.ObjectSchema, objB.ObjectSchema, StringComparison.Ordinal)
        End If

        If objA.ObjectSchema Is Nothing Then
            Return String.Equals(objB.ObjectSchema, objB.ObjectType.TypeName, StringComparison.OrdinalIgnoreCase)
        End If

        Return String.Equals(objA.ObjectSchema, objA.ObjectType.TypeName, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
