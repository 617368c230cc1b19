Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class DbQueryBuilderSqlCode
    Implements IDbQueryBuilderProcedure


    Dim Server As DbServer
    Dim CommandText As String


    Public Sub New(server As DbServer, commandText As String)
        If server Is Nothing Then
            Throw New ArgumentNullException("server")
        End If

        If commandText Is Nothing Then
            Throw New ArgumentNullException("commandText")
        End If

        Me.Server = server
        Me.CommandText = DbSqlHelper.FormatSqlLineEnd(commandText)
    End Sub

    Public Function Query(values As IDictionary(Of String, Object)) As String Implements IDbQueryBuilderProcedure.Query
        If values Is Nothing Then
            Throw New ArgumentNullException("values")
        End If

        Return ExpandDbCodeQuery(Me.Server, Me.CommandText, values)
    End Function


    Public Shared Function ExpandDbCodeQuery(server As DbServer, commandText As String, values As IDictionary(Of String, Object)) As String
        If String.IsNullOrEmpty(commandText) Then
            Return commandText
        End If

        If server Is Nothing Then
            Throw New ArgumentNullException("server")
        End If

        If values Is Nothing Then
            Throw New ArgumentNullException("values")
        End If

        Dim parameterRegex As New RegularExpressions.Regex(server.SqlParameterPattern)
        Dim m As RegularExpressions.Match
        Dim variableName As String

        ' crea la lista dei parametri presenti nella stringa sql, escludendo quelli dichiarati dall'utente
        Dim userParNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim parList As New List(Of String)
        Dim parNames As New HashSet(Of String)(StringComparer.Ordinal)
        For Each m In parameterRegex.Matches(commandText & " ")
            variableName = m.Groups(1).Value
            If userParNames.Contains(variableName) Then
                ' il parametro è già stato esaminato ed è dichiarato dall'utente
                Continue For
            End If

            If parNames.Contains(variableName) Then
                ' il parametro è già presente nella lista
                Continue For
            End If

            If m.Groups(1).Index > 7 AndAlso _
                commandText.Substring(0, m.Groups(1).Index - 1).TrimEnd().EndsWith("DECLARE", StringComparison.OrdinalIgnoreCase) Then
                ' il parametro è dichiarato dall'utente: 
                '   - assicura che quel nome sia escluso dai nomi dei parametri
                '   - non perdere tempo ad esaminarlo ancora una volta, se presente una seconda volta nella stringa
                userParNames.Add(variableName)
            Else
                ' parametro da inserire nella lista
                parList.Add(variableName)
                parNames.Add(variableName)
            End If
        Next

        If parList.Count = 0 Then
            ' nessun parametro nella stringa sql
            Return commandText
        End If

        ' sostituisce i parametri con i valori passati, in un solo passaggio e solo per nomi
        ' interi: ":id" non tocca ":id2" né il testo di un valore già inserito
        Dim sqlValues As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Dim value As Object
        value = Nothing
        For Each p As String In parList
            ' legge il valore del parametro
            variableName = p.Replace("@", "").Replace(":", "")
            If values.TryGetValue(variableName, value) AndAlso value IsNot Nothing Then
                ' sostituisce il parametro con il suo valore
                sqlValues(p) = server.DataTypes.ExcelValueToSqlValueByType(value)
            Else
                ' sostituisce il parametro con valore null
                sqlValues(p) = "NULL"
            End If
        Next
        Dim newCommandText As String = DbSqlParser.ReplaceParameterNames(commandText, sqlValues)

        ' compila le clausole "IS NULL"
        Return DbSqlParser.ReplaceSqlIsNull(newCommandText)
    End Function

End Class
