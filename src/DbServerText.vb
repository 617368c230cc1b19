''' <summary>
''' Text data provider. No database server specific information is available.
''' The class is used as placeholder.
''' </summary>
Public Class DbServerText : Inherits DbServer
    ''' <summary>
    ''' File-based text source. It has no server, database, credentials, schema or stored
    ''' procedures; only a file name is used.
    ''' </summary>
    Public Sub New()
        MyBase.New(DbServerType.Text)

        Name = "Text"

        DefaultProvider = "Galtario.Data.Text"

        IsServerSupported = False
        IsDatabaseSupported = False
        IsDatabaseDiscoverable = False
        IsFileNameSupported = True
        IsIntegratedSecuritySupported = False
        IsIntegratedSecurityByDefault = False
        IsUserNameSupported = False
        IsPasswordSupported = False
        IsPasswordRequired = False
        IsServerNameCaseSensitive = False
        IsSqlDB = False
        IsStoredProcedureSupported = False
        IsSchemaRequired = False
        IsSchemaSupported = False
        ' Table and column names are case sensitive in many DBs. So do not change the behavior.
        IsDatabaseObjectInUppercase = False
        IsDatabaseObjectInLowercase = False
        IsColumnNameInUppercase = False
        IsColumnNameInLowercase = False

        ' New features
        IsHandlers2Supported = False

        ' Entries alternate description and pattern, separated by '|'. Several patterns in one
        ' entry are separated by ';'.
        FileNameFilter = "All files (*.*)|*.*|" &
            "CSV files (*.csv)|*.csv|" &
            "XML files (*.xml)|*.xml|" &
            "HTML files (*.hml;*.html)|*.htm;*.html|" &
            "JSON files (*.json)|*.json"
        ObjectNameFormat = "{0}"
        ColumnNameFormat = "{0}"
        ParameterNameFormat = "{0}="
        ' Uses the same brace parameter syntax as OData: id becomes {id}, written as "id=" in name
        ' form.
        CodeParameterFormat = "{{{0}}}"
        ' Name of the parameter field within an sql string.
        SqlParameterPattern = "({[\w._][^}]*})"

        ' Stored procedures are not supported.
        ExecuteProcedureFormat = Nothing

        ' Text data types are unknown.
        ' Register Variant data type.
        RegisterVariantDataType()
    End Sub
End Class
