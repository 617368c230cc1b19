''' <summary>
''' Helpers for object names, SQL text and cell values.
''' </summary>
Friend NotInheritable Class DbSqlHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Splits "schema.name", "[schema].[name]", "schema"."name", `schema`.`name` or a bare name
    ''' at the last dot outside quotes, and removes the quotes. A bare name gives no schema.
    ''' </summary>
    Friend Shared Sub ParseQueryObject(ByVal queryObject As String, ByRef schema As String, ByRef name As String)
        schema = Nothing
        name = Nothing
        If String.IsNullOrEmpty(queryObject) Then Return

        Dim parts As New List(Of String)
        Dim part As New System.Text.StringBuilder()
        Dim closingQuote As Char = Nothing
        For Each c As Char In queryObject.Trim()
            If closingQuote <> Nothing Then
                If c = closingQuote Then closingQuote = Nothing Else part.Append(c)
            ElseIf c = "["c Then
                closingQuote = "]"c
            ElseIf c = """"c OrElse c = "`"c Then
                closingQuote = c
            ElseIf c = "."c Then
                parts.Add(part.ToString())
                part.Clear()
            Else
                part.Append(c)
            End If
        Next
        parts.Add(part.ToString())

        name = parts(parts.Count - 1)
        If parts.Count > 1 Then schema = parts(parts.Count - 2)
    End Sub

    Friend Shared Function GetObjectSchema(ByVal queryObject As String) As String
        Dim schema As String = Nothing
        Dim name As String = Nothing
        ParseQueryObject(queryObject, schema, name)
        Return schema
    End Function

    Friend Shared Function GetObjectName(ByVal queryObject As String) As String
        Dim schema As String = Nothing
        Dim name As String = Nothing
        ParseQueryObject(queryObject, schema, name)
        Return name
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
