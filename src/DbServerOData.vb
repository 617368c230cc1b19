''' <summary>
''' OData Database Server class.
''' </summary>
Public Class DbServerOData : Inherits DbServer
    ''' <summary>
    ''' OData source. The server is a URL, there is no database level and a schema is required.
    ''' Object and column names are used unquoted.
    ''' </summary>
    Public Sub New()
        MyBase.New(DbServerType.OData)

        Name = "OData"

        ' Used when no provider is specified.
        DefaultProvider = "Galtario.Data.Web"

        IsServerSupported = True
        IsDatabaseSupported = False
        IsDatabaseDiscoverable = False
        IsFileNameSupported = False
        IsIntegratedSecuritySupported = True
        IsIntegratedSecurityByDefault = True
        ' When integrated security is on, those parameters are ignored.
        IsUserNameSupported = False
        IsPasswordSupported = False
        IsPasswordRequired = False
        ' Server is a URL, which is case sensitive.
        IsServerNameCaseSensitive = True
        IsSqlDB = False
        IsStoredProcedureSupported = True
        IsSchemaRequired = True
        IsSchemaSupported = True
        ' Table and column names are case sensitive in many DBs. So do not change the behavior.
        IsDatabaseObjectInUppercase = False
        IsDatabaseObjectInLowercase = False
        IsColumnNameInUppercase = False
        IsColumnNameInLowercase = False

        ' New features
        IsHandlers2Supported = False

        FileNameFilter = FileNameFilter
        ObjectNameFormat = "{0}"
        ColumnNameFormat = "{0}"
        ' A parameter named top is written as "top=".
        ParameterNameFormat = "{0}="
        ' The doubled braces are escapes, so id becomes {id}. The pattern below captures braces
        ' whose first character is a word character, dot or underscore, up to the first closing
        ' brace; for example {id} in "ID eq {id}".
        CodeParameterFormat = "{{{0}}}"
        ' Name of the parameter field within an sql string.
        SqlParameterPattern = "({[\w._][^}]*})"

        ExecuteProcedureFormat = Nothing

        ' Register supported data types.
        RegisterDataTypes()

        ' Register Variant data type.
        RegisterVariantDataType()
    End Sub

    ''' <summary>
    ''' Edm type names are registered in their mixed case, and this type list does not set
    ''' IsDataTypeInLowercase.
    ''' </summary>
    Protected Sub RegisterDataTypes()
        ColumnNameFormat = "{0}"

        ' Integer types
        DataTypes.AddDataType("Edm.Int32", DbExcelType.IntegerType, DbType.Int32, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("Edm.Int16", DbExcelType.IntegerType, DbType.Int16, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("Edm.Int64", DbExcelType.IntegerType, DbType.Int64, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("Edm.SByte", DbExcelType.IntegerType, DbType.SByte, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("Edm.Byte", DbExcelType.IntegerType, DbType.Byte, "{0}", ColumnNameFormat, True, "{0}", "G")

        ' Boolean
        DataTypes.AddDataType("Edm.Boolean", DbExcelType.BooleanType, DbType.Boolean, "{0}", ColumnNameFormat, True, "{0}", Nothing)

        ' Floating point numbers
        DataTypes.AddDataType("Edm.Double", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("Edm.Float", DbExcelType.DoubleType, DbType.Double, "{0}", ColumnNameFormat, True, "{0}", "G")
        DataTypes.AddDataType("Edm.Decimal", DbExcelType.DoubleType, DbType.Decimal, "{0}", ColumnNameFormat, True, "{0}", "G")

        DataTypes.AddDataType("Edm.Guid", DbExcelType.GuidType, DbType.Guid, "{0}", ColumnNameFormat, False, "{0}", Nothing)

        ' Date and time types
        DataTypes.AddDataType("Edm.DateTime", DbExcelType.DateTimeType, DbType.DateTime, "{0}", ColumnNameFormat, True, "{0}", "yyyy-MM-dd HH:mm:ss")
        DataTypes.AddDataType("Edm.DateTimeOffset", DbExcelType.DateTimeOffsetType, DbType.DateTimeOffset, "{0}", ColumnNameFormat, True, "{0}", "yyyy-MM-dd HH:mm:ss zzz")
        DataTypes.AddDataType("Edm.Time", DbExcelType.TimeType, DbType.Time, "{0}", ColumnNameFormat, True, "{0}", "HH:mm:ss")

        ' String types
        DataTypes.AddDataType("Edm.String", DbExcelType.StringType, DbType.String, "{0}", ColumnNameFormat, True, "{0}", Nothing)

        ' binary data types
        DataTypes.AddDataType("Edm.Binary", DbExcelType.NotSupported, DbType.Binary, "{0}", Nothing, False, Nothing, Nothing)

    End Sub
End Class
