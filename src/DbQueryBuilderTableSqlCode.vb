Imports System.Text.RegularExpressions

Public Class DbQueryBuilderTableSqlCode
    Implements gsqlcmd.IDbQueryBuilderTableProcedure

    Private Class ParameterBinding
        Public Property Name As String
        Friend TableColumn As Integer
    End Class

    Public Property InverseArray As Boolean Implements gsqlcmd.IDbQueryBuilderTableProcedure.InverseArray
    Private Server As DbServer
    Private CommandText As String
    Private Parameters As New List(Of ParameterBinding)


    Public Sub New(ByVal server As DbServer, ByVal commandText As String,
    ByVal fieldColumns As IDictionary(Of String, Integer), ByVal values As IDictionary(Of String, Object))
        If server Is Nothing Then Throw New ArgumentNullException("server")
        If fieldColumns Is Nothing Then Throw New ArgumentNullException("fieldColumns")
        Me.Server = server

        ' With no command text, CommandText stays Nothing and no parameters are collected.
        If String.IsNullOrEmpty(commandText) Then Return

        ' Each row's script ends with a line break so consecutive row scripts stay separated.
        Me.CommandText = DbSqlHelper.FormatSqlCommandEnd(commandText).TrimEnd & vbCrLf

        Dim regex As Regex = New Regex(server.SqlParameterPattern)
        Dim columnIndex As Integer = 0
        Dim paramName As String
        Dim tokens As New List(Of String)
        ' Each distinct token is kept once. The text gets a trailing space so a token at the very
        ' end still has a following character.
        For Each m As Match In regex.Matches(commandText & " ")
            If tokens.IndexOf(m.Groups(1).Value) < 0 Then tokens.Add(m.Groups(1).Value)
        Next
        tokens.Sort()

        Dim value As Object = Nothing
        Dim sqlValue As String = Nothing

        ' Tokens are sorted and walked from the end, and Parameters keeps this order for Query.
        ' A token is replaced only as a whole name, so "@id" leaves "@id2" as it is.
        For i As Integer = tokens.Count - 1 To 0 Step -1
            ' Prefixes are stripped to match column and value keys, so "@Name" and ":Name" both
            ' look up "Name".
            paramName = tokens(i).Replace("@", "").Replace(":", "")
            If fieldColumns.TryGetValue(paramName, columnIndex) Then
                'Parameter, bound to the table column
                Me.Parameters.Add(New ParameterBinding)
                With Me.Parameters(Me.Parameters.Count - 1)
                    .Name = tokens(i)
                    .TableColumn = columnIndex
                End With
            Else
                '"fixed" field
                If values IsNot Nothing AndAlso values.TryGetValue(paramName, value) Then
                    'This field is bound to a common value
                    sqlValue = server.DataTypes.ExcelValueToSqlValueByType(value)
                Else
                    'Broken link! Inserting NULL value
                    sqlValue = "NULL"
                End If
                'Replacing the command text directly
                Me.CommandText = DbSqlParser.ReplaceParameterNames(Me.CommandText, New Dictionary(Of String, String) From {{tokens(i), sqlValue}})
            End If
        Next
    End Sub


    Public Function Query(ByVal data As Object(,), ByVal row As Integer) As String Implements gsqlcmd.IDbQueryBuilderTableProcedure.Query
        If data Is Nothing Then Throw New ArgumentNullException("data")

        Dim sqlCodeText As String = Me.CommandText
        Dim sqlValue As String = Nothing
        Dim sqlValues As New Dictionary(Of String, String)(StringComparer.Ordinal)

        ' Every occurrence of each token is replaced as a whole name, all in one pass, so the
        ' text of an inserted value is not searched for later tokens.
        For i As Integer = 0 To Me.Parameters.Count - 1
            If Me.InverseArray Then
                ' No column type is known here, so the SQL literal follows the value's own type.
                sqlValue = Me.Server.DataTypes.ExcelValueToSqlValueByType(data(Me.Parameters(i).TableColumn, row))
            Else
                sqlValue = Me.Server.DataTypes.ExcelValueToSqlValueByType(data(row, Me.Parameters(i).TableColumn))
            End If
            sqlValues(Me.Parameters(i).Name) = sqlValue
        Next
        sqlCodeText = DbSqlParser.ReplaceParameterNames(sqlCodeText, sqlValues)

        sqlCodeText = DbSqlParser.ReplaceSqlIsNull(sqlCodeText)

        Return sqlCodeText
    End Function

End Class
