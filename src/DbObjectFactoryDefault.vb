''' <summary>
''' Supplies the default IDbObjectFactory as a single shared instance, created by the shared field
''' initializer and returned by GetObjectFactory on every call. Its query-list, object, field and
''' parameter Create methods each return a new default info object typed as its interface, so
''' loaders can fill collections without knowing the concrete classes.
''' </summary>
Friend Class DbObjectFactoryDefault
    Implements IDbObjectFactory
    Private Shared _ObjectFactory As New DbObjectFactoryDefault

    Friend Shared ReadOnly Property GetObjectFactory() As IDbObjectFactory
        Get
            Return _ObjectFactory
        End Get
    End Property

    Public Function CreateQueryListInfo() As IDbQueryListInfo Implements IDbObjectFactory.CreateQueryListInfo
        Return New DbQueryListInfo
    End Function

    Public Function CreateObjectInfo() As IDbObjectInfo Implements IDbObjectFactory.CreateObjectInfo
        Return New DbObjectInfo
    End Function

    Public Function CreateFieldInfo() As IDbFieldInfo Implements IDbObjectFactory.CreateFieldInfo
        Return New DbFieldInfo
    End Function

    Public Function CreateParameterInfo() As IDbParameterInfo Implements IDbObjectFactory.CreateParameterInfo
        Return New DbParameterInfo
    End Function

    Public Function CreateHandlerInfo() As IDbHandlerInfo Implements IDbObjectFactory.CreateHandlerInfo
        Throw New NotImplementedException
    End Function
End Class
