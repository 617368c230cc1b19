Imports System.Globalization

''' <summary>
''' How one server data type is named, read, compared and written as a literal, as registered
''' by DbDataTypes.AddDataType.
''' </summary>
Public Class DbDataTypeProperties

    Friend Sub New(ByVal dataType As String, ByVal excelType As DbExcelType, ByVal dbType As DbType, ByVal dataTypeNameFormat As String, ByVal selectFieldFormat As String, ByVal isWhereSuitable As Boolean, ByVal sqlValueFormat As String, ByVal toStringFormat As String, ByVal maxSelectLength As Integer, ByVal maxSelectFieldFormat As String)
        Me.DataType = dataType
        Me.ExcelType = excelType
        Me.DbType = dbType
        Me.DataTypeNameFormat = dataTypeNameFormat
        Me.SelectFieldFormat = selectFieldFormat
        Me.IsWhereSuitable = isWhereSuitable
        Me.SqlValueFormat = sqlValueFormat
        Me.ToStringFormat = toStringFormat
        Me.MaxSelectLength = maxSelectLength
        Me.MaxSelectFieldFormat = maxSelectFieldFormat
    End Sub

    Public Property DataType As String
    Public Property ExcelType As DbExcelType
    Public Property DbType As DbType
    ''' <summary>{0} is the type name, {1} the length, {2} the precision and {3} the scale.</summary>
    Public Property DataTypeNameFormat As String
    Public Property SelectFieldFormat As String
    Public Property IsWhereSuitable As Boolean
    Public Property SqlValueFormat As String
    Public Property ToStringFormat As String
    Public Property MaxSelectLength As Integer
    Public Property MaxSelectFieldFormat As String

    ''' <summary>
    ''' The type as declared, for example "varchar" with length "50" gives "varchar(50)".
    ''' </summary>
    Public Function FormatDataType(ByVal maxLength As String, ByVal precision As String, ByVal scale As String) As String
        Return String.Format(CultureInfo.InvariantCulture, DataTypeNameFormat, DataType, maxLength, precision, scale)
    End Function

    Public Function Clone() As DbDataTypeProperties
        Return DirectCast(MemberwiseClone(), DbDataTypeProperties)
    End Function
End Class
