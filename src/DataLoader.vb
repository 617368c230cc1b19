''' <summary>
''' Provides a data-access object chosen per connection: GetDataLoader inspects the connection's
''' server flags, builds a loader subtype through the Create helpers, and stores the connection,
''' object factory and data language on it. Callers then use the overridable Load, GetQueryFor,
''' Execute and table-format members; in this base class they return success without doing any work,
''' and TestConnection returns an unknown-provider status. LoadDataToDataTable is the one concrete
''' pipeline here. It fetches a two-dimensional array through LoadDataToArray and converts it with
''' ArrayToDataTable. ClearCache forwards to the shared cache in DbConfigQuery.
''' </summary>
Public Class DataLoader
    Private _Connection As DbObjectConnection
    Private _KeepConnectionOpened As Boolean
    Private _Factory As IDbObjectFactory
    Private _DataLanguage As String
    Private _ObjectTranslationObject As String
    Private _ColumnTranslationObject As String
    Private _ValueQueryObject As String

    ''' <summary>
    ''' Returns a DatabaseLoader typed as the base class; GetDataLoader uses it for servers flagged
    ''' IsSqlDB.
    ''' </summary>
    Friend Shared Function CreateDatabaseLoader() As DataLoader
        Return New DatabaseLoader
    End Function

    Friend Shared Function CreateTextLoader() As DataLoader
        Throw New NotImplementedException("TextLoader not implemented")
    End Function

    Friend Shared Function CreateHttpLoader() As DataLoader
        Throw New NotImplementedException("HttpLoader not implemented")
    End Function

    Friend Shared Function CreateODataLoader() As DataLoader
        Throw New NotImplementedException("ODataLoader not implemented")
    End Function

    ''' <summary>
    ''' The server flags are tested in a fixed order: OData, then Text, then SqlDB. A server that
    ''' reports several flags gets the first match, and one with none set gets a plain DataLoader
    ''' with the default members. The factory and data language are stored as given, including
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetDataLoader(ByVal connection As DbObjectConnection, _
                                         ByVal factory As IDbObjectFactory, _
                                         ByVal dataLanguage As String) As DataLoader
        ' Checked first because the branch below dereferences connection.Provider.Server.
        If connection Is Nothing Then Throw New ArgumentNullException("connection")
        Dim loader As DataLoader
        If connection.Provider.Server.IsOData Then
            loader = CreateODataLoader()
        ElseIf connection.Provider.Server.IsText Then
            loader = CreateTextLoader()
        ElseIf connection.Provider.Server.IsSqlDB Then
            loader = CreateDatabaseLoader()
        Else
            loader = New DataLoader
        End If
        ' Settings are applied after creation, so every subtype receives the same connection,
        ' factory and language whichever Create helper built it.
        With loader
            .Connection = connection
            .Factory = factory
            .DataLanguage = dataLanguage
        End With
        Return loader
    End Function

    ''' <summary>
    ''' Clearing affects all loaders at once, since it calls a shared method on DbConfigQuery rather
    ''' than touching any instance state.
    ''' </summary>
    Public Shared Sub ClearCache()
        DbConfigQuery.ClearCache()
    End Sub

    ''' <summary>
    ''' Protected, so outside code gets instances only through GetDataLoader while subclasses can
    ''' still call it.
    ''' </summary>
    Protected Sub New()

    End Sub

    Public Property Connection() As DbObjectConnection
        Get
            Return _Connection
        End Get
        Set(ByVal value As DbObjectConnection)
            _Connection = value
        End Set
    End Property

    Public Overridable Property KeepConnectionOpened() As Boolean
        Get
            Return _KeepConnectionOpened
        End Get
        Set(ByVal value As Boolean)
            _KeepConnectionOpened = value
        End Set
    End Property

    Protected Property Factory() As IDbObjectFactory
        Get
            Return _Factory
        End Get
        Set(ByVal value As IDbObjectFactory)
            _Factory = value
        End Set
    End Property

    Public Property DataLanguage() As String
        Get
            Return _DataLanguage
        End Get
        Set(ByVal value As String)
            _DataLanguage = value
        End Set
    End Property

    Public Property ObjectTranslationObject() As String
        Get
            Return _ObjectTranslationObject
        End Get
        Set(ByVal value As String)
            _ObjectTranslationObject = value
        End Set
    End Property
    Public Property ColumnTranslationObject() As String
        Get
            Return _ColumnTranslationObject
        End Get
        Set(ByVal value As String)
            _ColumnTranslationObject = value
        End Set
    End Property


    Public Property ValueQueryObject() As String
        Get
            Return _ValueQueryObject
        End Get
        Set(ByVal value As String)
            _ValueQueryObject = value
        End Set
    End Property

    ''' <summary>
    ''' The base version returns True and ignores its arguments, as do the other overridable Load,
    ''' GetQueryFor, Execute and table-format members below; a subtype can override any of them.
    ''' </summary>
    Public Overridable Function ExecuteNonQuery(ByVal commandText As String, ByVal infoMessageHandler As EventHandler(Of DbInfoMessageEventArgs)) As Boolean
        Return True
    End Function

    Public Overridable Function ExecuteBatchCommands(ByVal batchCommands As IList(Of DbBatchCommand)) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Starts with a 1x1 placeholder array that LoadDataToArray may replace through ByRef. With the
    ''' base LoadDataToArray the placeholder comes back unchanged, so ArrayToDataTable computes
    ''' columnCount 0 and recordCount 0 and adds nothing, yet True is returned. When LoadDataToArray
    ''' returns False, dt is left untouched.
    ''' </summary>
    Public Overridable Function LoadDataToDataTable(ByVal commandText As String, ByVal objectType As DbObjectType, ByVal dt As DataTable) As Boolean
        Dim dataArray(0, 0) As Object
        If LoadDataToArray(commandText, objectType, dataArray) Then
            ArrayToDataTable(dataArray, dt)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The array is passed ByRef so an override can allocate one of the right size; it must follow
    ''' the (column, record) layout that ArrayToDataTable reads.
    ''' </summary>
    Public Overridable Function LoadDataToArray(ByVal commandText As String, ByVal objectType As DbObjectType, ByRef dataArray(,) As Object) As Boolean
        Return True
    End Function

    Public Overridable Function LoadDataByAction(ByVal commandText As String, ByVal objectType As DbObjectType, ByVal action As Action(Of IDataReader)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadQueryLists(Of T As IDbQueryListInfo)(ByVal queryList As ICollection(Of T)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadObjects(Of T As IDbObjectInfo)(ByVal queryList As String, ByVal objectList As ICollection(Of T)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadObjectInfo(ByVal queryList As String, ByVal schema As String, ByVal name As String, ByVal objectInfo As IDbObjectInfo) As Boolean
        Return True
    End Function

    Public Overridable Function LoadObjectTranslation() As Boolean
        Return True
    End Function

    Public Overridable Function LoadColumnTranslation() As Boolean
        Return True
    End Function

    Public Overridable Function LoadValueQueryObject() As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForObjectTranslation(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForColumnTranslation(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForEventHandlers(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForParameterValues(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForObjectFormats(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetQueryForObjectFormatUpdate(ByRef query As String) As Boolean
        Return True
    End Function

    Public Overridable Function LoadFields(Of T As IDbFieldInfo)(ByVal schema As String, ByVal name As String, ByVal code As String, ByVal objectType As DbObjectType, ByVal fields As ICollection(Of T)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadParameters(Of T As IDbParameterInfo)(ByVal schema As String, ByVal name As String, ByVal code As String, ByVal objectType As DbObjectType, ByVal parameters As ICollection(Of T)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadParameters(Of T As IDbParameterInfo)(ByVal schema As String, ByVal name As String, ByVal parameters As ICollection(Of T)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadFieldValues(ByVal field As IDbFieldBaseInfo, ByVal commandText As String) As Boolean
        Return True
    End Function

    Public Overridable Function LoadHandlers(Of T As IDbHandlerInfo)(ByVal schema As String, ByVal name As String, ByVal handlers As ICollection(Of T)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadObjectsWithTableFormats(ByVal objectList As ICollection(Of String)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadTableFormatLoadQuery() As Boolean
        Return True
    End Function

    Public Overridable Function LoadTableFormatSaveQuery() As Boolean
        Return True
    End Function

    Public Overridable Function LoadTableFormat(ByVal schema As String, ByVal name As String, ByRef format As String) As Boolean
        Return True
    End Function

    Public Overridable Function SaveTableFormat(ByVal schema As String, ByVal name As String, ByVal format As String) As Boolean
        Return True
    End Function

    Public Overridable Function LoadDatabases(ByVal databaseList As ICollection(Of String)) As Boolean
        Return True
    End Function

    Public Overridable Function LoadSchemas(ByVal schemaList As ICollection(Of String)) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The base result for a server that none of the GetDataLoader branches recognised; force and
    ''' connectionTimeout are ignored here.
    ''' </summary>
    Public Overridable Function TestConnection(ByVal force As Boolean, ByVal connectionTimeout As Integer) As DbExecuteStatus
        Return DbExecuteStatus.UnknownProviderName
    End Function

    ''' <summary>
    ''' Expects dataArray indexed (column, record). Record index 0 of each column holds its name,
    ''' column index 0 is skipped, and data starts at (1,1). For an array declared (3,4),
    ''' GetLength(0) is 4 and GetLength(1) is 5, giving columnCount 3 and recordCount 4: three
    ''' columns named from (1,0), (2,0) and (3,0), and four records.
    ''' </summary>
    Protected Friend Shared Sub ArrayToDataTable(ByVal dataArray(,) As Object, ByVal dt As DataTable)
        If dataArray Is Nothing Then Throw New ArgumentNullException("dataArray")
        If dt Is Nothing Then Throw New ArgumentNullException("dt")

        Dim recordCount As Integer = dataArray.GetLength(1) - 1
        Dim columnCount As Integer = dataArray.GetLength(0) - 1
        ' Columns are appended to whatever dt already holds, while the type loop below addresses
        ' them as i - 1, so dt is expected to start with no columns.
        For i As Integer = 1 To columnCount
            dt.Columns.Add(CStr(dataArray(i, 0)))
        Next
        ' Each column takes the runtime type of its first non-Nothing value, and a column holding
        ' only Nothing keeps the DataTable default of String. This has to run before any rows are
        ' added, because a DataColumn's DataType cannot be changed once the table contains data.
        For i As Integer = 1 To columnCount
            For j As Integer = 1 To recordCount
                Dim v As Object = dataArray(i, j)
                If v IsNot Nothing Then
                    dt.Columns(i - 1).DataType = v.GetType
                    Exit For
                End If
            Next
        Next
        ' One buffer is reused for every record; each pass overwrites all columnCount slots before
        ' Rows.Add, so no value carries over from the previous record.
        Dim values(columnCount - 1) As Object
        For i As Integer = 1 To recordCount
            For j As Integer = 1 To columnCount
                values(j - 1) = dataArray(j, i)
            Next
            ' A record that Rows.Add rejects with ArgumentException or InvalidCastException, such
            ' as a value that cannot be stored in its column's inferred type, is dropped, and the
            ' loop continues with the next record.
            Try
                dt.Rows.Add(values)
            Catch ex As ArgumentException
            Catch ex As InvalidCastException
            End Try
        Next
    End Sub
End Class
