''' <summary>Represents a database-management-system provider.</summary>
Public Enum DbProviderType
  ''' <summary>Representaion of "Not initialized" value.</summary>
  NotInitialized
  ''' <summary>DB server provider is unknown.</summary>
  Unknown
  ''' <summary>SQL Server ADO.NET provider.</summary>
  SqlServerNet
  ''' <summary>Generic SQL Server OLE DB Provider.</summary>
  SqlServerOleDb
  ''' <summary>SQL Server 2008 OLE DB Provider(10.00).</summary>
  SqlServerOleDb10
  ''' <summary>SQL Server 2012 OLE DB Provider(11.00).</summary>
  SqlServerOleDb11
  ''' <summary>Generic SQL Server ODBC Driver.</summary>
  SqlServerOdbc
  ''' <summary>SQL Server 2008 ODBC Driver(10.00).</summary>
  SqlServerOdbc10
  ''' <summary>SQL Server 2012 ODBC Driver(11.00).</summary>
  SqlServerOdbc11
  ''' <summary>Oracle managed provider for the Microsoft .NET Framework.</summary>
  OracleNet
  ''' <summary>Oracle OLE DB Provider deprecated by Oracle Corp.</summary>
  OracleOleDb
  ''' <summary>Microsoft Oracle OLE DB Provider.</summary>
  OracleOleDbMS
  ''' <summary>Microsoft Oracle ODBC Driver.</summary>
  OracleOdbc
  ''' <summary>Oracle ODBC Driver deprecated by Oracle Corp.</summary>
  OracleOdbcMS
  ''' <summary>DB2 ADO.NET Provider.</summary>
  DB2Net
  ''' <summary>Microsoft OLE DB Provider for DB2.</summary>
  DB2OleDb
  ''' <summary>IBM OLE DB Provider for DB2.</summary>
  DB2OleDbMS
  ''' <summary>IBM DB2 ODBC Driver.</summary>
  DB2Odbc
  ''' <summary>MySQL ADO.NET Provider.</summary>
  MySqlNet
  ''' <summary>MySQL OLE DB Provider.</summary>
  MySqlOleDb
  ''' <summary>MySQL ODBC Driver.</summary>
  MySqlOdbc
  ''' <summary>NuoDB ADO.NET Provider.</summary>
  NuoDbNet
  ''' <summary>NuoDB ODBC Driver.</summary>
  NuoDbOdbc
  ''' <summary>PostgreSQL ADO.NET.</summary>
  PostgreSqlNet
  ''' <summary>PostgreSQL ODBC Driver.</summary>
  PostgreSqlOdbc
  ''' <summary>Generic SQL Server CE Provider.</summary>
  SqlServerCeNet
  ''' <summary>Microsoft OLE DB Provider for SQL Server CE.</summary>
  SqlServerCeOleDb
  ''' <summary>Text server CSV FILE OLE DB Provider.</summary>
  GaltarioText
  ''' <summary>OData ADO.NET provider.</summary>
  GaltarioWeb
End Enum
