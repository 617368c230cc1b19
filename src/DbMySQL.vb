Imports System.Globalization
Imports System.Text

''' <summary>
''' MySQL helpers.
''' </summary>
Friend NotInheritable Class DbMySQL

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Turns the param_list text of a MySQL routine, e.g. "IN p_id INT, OUT p_name VARCHAR(50)",
    ''' into a parameter rowset, one row per parameter built with the server's
    ''' InformationSchemaObjectParameterFormatString: the mode (IN when none is given, as for
    ''' functions), the name without quotes and the base data type in lowercase, e.g. varchar.
    ''' Nothing when the list is empty.
    ''' </summary>
    Friend Shared Function ParamListParser(ByVal schema As String, ByVal name As String, ByVal paramList As String) As String
        Dim format As String = DbServerFactory.GetServer(DbServerType.MySql).InformationSchemaObjectParameterFormatString
        If String.IsNullOrEmpty(paramList) OrElse String.IsNullOrEmpty(format) Then Return Nothing

        ' Commas inside parentheses or quotes, as in DECIMAL(10,2) or ENUM('a','b'), do not split.
        Dim items As New List(Of String)
        Dim item As New StringBuilder()
        Dim depth As Integer = 0
        Dim quote As Char = Nothing
        For Each c As Char In paramList
            If quote <> Nothing Then
                If c = quote Then quote = Nothing
            ElseIf c = "'"c OrElse c = """"c OrElse c = "`"c Then
                quote = c
            ElseIf c = "("c Then
                depth += 1
            ElseIf c = ")"c Then
                depth -= 1
            ElseIf c = ","c AndAlso depth = 0 Then
                items.Add(item.ToString())
                item.Clear()
                Continue For
            End If
            item.Append(c)
        Next
        items.Add(item.ToString())

        Dim sb As New StringBuilder()
        Dim position As Integer = 0
        For Each text As String In items
            text = text.Trim()
            If text.Length = 0 Then Continue For

            Dim mode As String = "IN"
            Dim firstSpace As Integer = text.IndexOfAny(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf})
            If firstSpace > 0 Then
                Select Case text.Substring(0, firstSpace).ToUpperInvariant()
                    Case "IN", "OUT", "INOUT"
                        mode = text.Substring(0, firstSpace).ToUpperInvariant()
                        text = text.Substring(firstSpace).Trim()
                End Select
            End If

            Dim paramName As String
            Dim dataType As String
            If text.StartsWith("`", StringComparison.Ordinal) AndAlso text.IndexOf("`"c, 1) > 0 Then
                paramName = text.Substring(1, text.IndexOf("`"c, 1) - 1)
                dataType = text.Substring(text.IndexOf("`"c, 1) + 1).Trim()
            Else
                Dim nameEnd As Integer = text.IndexOfAny(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf})
                If nameEnd < 0 Then nameEnd = text.Length
                paramName = text.Substring(0, nameEnd)
                dataType = text.Substring(nameEnd).Trim()
            End If
            Dim typeEnd As Integer = dataType.IndexOfAny(New Char() {"("c, " "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf})
            If typeEnd >= 0 Then dataType = dataType.Substring(0, typeEnd)

            position += 1
            If position > 1 Then sb.Append(" UNION ALL ")
            sb.Append("SELECT")
            sb.AppendFormat(CultureInfo.InvariantCulture, format.Replace("'IN' AS PARAMETER_MODE", "'" & mode & "' AS PARAMETER_MODE"),
                If(schema, "").Replace("'", "''"), If(name, "").Replace("'", "''"), position,
                paramName.Replace("'", "''"), dataType.ToLowerInvariant().Replace("'", "''"))
        Next
        If position = 0 Then Return Nothing
        Return "(" & sb.ToString() & ")"
    End Function
End Class
