''' <summary>Represents a database-management-system provider class.</summary>
Public Enum DbProviderClassType
  ''' <summary>
  ''' NotInitialized is 0, the default value. Reordering members changes numeric values.
  ''' </summary>
  NotInitialized ' Representaion of "Not initialized" value.
  Unknown ' Unknown provider.
  Net ' .NET provider.
  OleDb ' OLE DB provider.
  Odbc ' ODBC provider.
  Dsn ' DSN provider.
  Web
  Text
End Enum
