''' <summary>Represents a database management system.</summary>
Public Enum DbServerType
  ''' <summary>
  ''' NotInitialized is 0, the default value. Reordering members changes stored numeric values.
  ''' </summary>
  NotInitialized
  Unknown
  SqlServer
  Oracle
  DB2
  MySql
  SqlServerCE
  OData
  Text
  NuoDB
  PostgreSQL
End Enum
