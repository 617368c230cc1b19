''' <summary>
''' Helpers for object names, SQL text and cell values.
''' </summary>
Friend NotInheritable Class DbSqlHelper

    Private Sub New()
    End Sub

    Friend Shared Sub ParseQueryObject(ByVal queryObject As String, ByRef schema As String, ByRef name As String)
        Throw New NotImplementedException()
    End Sub

    Friend Shared Function GetObjectSchema(ByVal queryObject As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function GetObjectName(ByVal queryObject As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function GetBooleanValue(ByVal value As String) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function GetValueExcelType(ByVal value As Object) As DbExcelType
        Throw New NotImplementedException()
    End Function

    Friend Shared Function TryParseInteger(ByVal value As Object, ByRef result As Long) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function TryParseDouble(ByVal value As Object, ByRef result As Double) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function TryParseDateTime(ByVal value As Object, ByRef result As DateTime) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function TryParseBoolean(ByVal value As Object, ByRef result As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function IsLongTextValue(ByVal value As Object) As Boolean
        Throw New NotImplementedException()
    End Function

    Friend Shared Function ExcelValueToRibbonValue(ByVal value As Object) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function FormatSqlLineEnd(ByVal commandText As String) As String
        Throw New NotImplementedException()
    End Function

    Friend Shared Function FormatSqlCommandEnd(ByVal commandText As String) As String
        Throw New NotImplementedException()
    End Function
End Class
