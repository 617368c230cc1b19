''' <summary>
''' Factory for the five metadata description types: query list entries, objects, fields, parameters
''' and handlers.
''' </summary>
Public Interface IDbObjectFactory
  Function CreateQueryListInfo() As IDbQueryListInfo
  Function CreateObjectInfo() As IDbObjectInfo
  Function CreateFieldInfo() As IDbFieldInfo
  Function CreateParameterInfo() As IDbParameterInfo
  Function CreateHandlerInfo() As IDbHandlerInfo
End Interface
