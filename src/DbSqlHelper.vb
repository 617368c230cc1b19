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

    ''' <summary>
    ''' Reads a metadata flag: "YES", "Y", "TRUE", "T" or a non-zero number are true; anything
    ''' else, including an empty value, is false.
    ''' </summary>
    Friend Shared Function GetBooleanValue(ByVal value As String) As Boolean
        Dim result As Boolean
        Return TryParseBoolean(value, result) AndAlso result
    End Function

    ''' <summary>The value kind of a .NET value.</summary>
    Friend Shared Function GetValueExcelType(ByVal value As Object) As DbExcelType
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return DbExcelType.NullType
        Select Case Type.GetTypeCode(value.GetType())
            Case TypeCode.String, TypeCode.Char
                Return DbExcelType.StringType
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                Return DbExcelType.IntegerType
            Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                Return DbExcelType.DoubleType
            Case TypeCode.Boolean
                Return DbExcelType.BooleanType
            Case TypeCode.DateTime
                Return DbExcelType.DateTimeType
        End Select
        If TypeOf value Is TimeSpan Then Return DbExcelType.TimeType
        If TypeOf value Is DateTimeOffset Then Return DbExcelType.DateTimeOffsetType
        If TypeOf value Is Guid Then Return DbExcelType.GuidType
        If TypeOf value Is Byte() Then Return DbExcelType.ImageType
        Return DbExcelType.NotSupported
    End Function

    ''' <summary>
    ''' An integer value, a whole floating-point value in the Long range, or invariant integer text.
    ''' </summary>
    Friend Shared Function TryParseInteger(ByVal value As Object, ByRef result As Long) As Boolean
        If value Is Nothing Then Return False
        Select Case GetValueExcelType(value)
            Case DbExcelType.IntegerType
                result = Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
                Return True
            Case DbExcelType.DoubleType
                Dim d As Double = Convert.ToDouble(value, Globalization.CultureInfo.InvariantCulture)
                If d <> Math.Floor(d) OrElse d < Long.MinValue OrElse d >= Long.MaxValue Then Return False
                result = CLng(d)
                Return True
            Case DbExcelType.StringType
                Return Long.TryParse(value.ToString().Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, result)
        End Select
        Return False
    End Function

    ''' <summary>A numeric value or invariant number text.</summary>
    Friend Shared Function TryParseDouble(ByVal value As Object, ByRef result As Double) As Boolean
        If value Is Nothing Then Return False
        Select Case GetValueExcelType(value)
            Case DbExcelType.IntegerType, DbExcelType.DoubleType
                result = Convert.ToDouble(value, Globalization.CultureInfo.InvariantCulture)
                Return True
            Case DbExcelType.StringType
                Return Double.TryParse(value.ToString().Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, result)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' A date-time value, a time of day, a date serial number (days since 1899-12-30, so 0.25
    ''' is 06:00) or invariant date text.
    ''' </summary>
    Friend Shared Function TryParseDateTime(ByVal value As Object, ByRef result As DateTime) As Boolean
        If value Is Nothing Then Return False
        If TypeOf value Is DateTime Then
            result = CDate(value)
            Return True
        ElseIf TypeOf value Is DateTimeOffset Then
            result = DirectCast(value, DateTimeOffset).DateTime
            Return True
        ElseIf TypeOf value Is TimeSpan Then
            result = New DateTime().Add(DirectCast(value, TimeSpan))
            Return True
        End If
        Select Case GetValueExcelType(value)
            Case DbExcelType.IntegerType, DbExcelType.DoubleType
                Dim d As Double = Convert.ToDouble(value, Globalization.CultureInfo.InvariantCulture)
                If d <= -657435.0 OrElse d >= 2958466.0 Then Return False
                result = DateTime.FromOADate(d)
                Return True
            Case DbExcelType.StringType
                Return DateTime.TryParse(value.ToString().Trim(), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, result)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' A Boolean, a number (non-zero is true), or the text true/false, yes/no, y/n, t/f.
    ''' </summary>
    Friend Shared Function TryParseBoolean(ByVal value As Object, ByRef result As Boolean) As Boolean
        If value Is Nothing Then Return False
        Select Case GetValueExcelType(value)
            Case DbExcelType.BooleanType
                result = CBool(value)
                Return True
            Case DbExcelType.IntegerType, DbExcelType.DoubleType
                result = Convert.ToDouble(value, Globalization.CultureInfo.InvariantCulture) <> 0
                Return True
            Case DbExcelType.StringType
                Dim text As String = value.ToString().Trim()
                Select Case text.ToUpperInvariant()
                    Case "TRUE", "YES", "Y", "T"
                        result = True
                        Return True
                    Case "FALSE", "NO", "N", "F"
                        result = False
                        Return True
                End Select
                Dim d As Double
                If Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
                    result = d <> 0
                    Return True
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' True for the '&lt;...&gt;' placeholder that selects put in place of text too long to read,
    ''' so that the real value is never overwritten with it.
    ''' </summary>
    Friend Shared Function IsLongTextValue(ByVal value As Object) As Boolean
        Return TypeOf value Is String AndAlso String.Equals(CStr(value), "<...>", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' The text shown for a value in a value list: Nothing for no value, dates as yyyy-MM-dd
    ''' (with HH:mm:ss when there is a time), numbers in invariant form.
    ''' </summary>
    Friend Shared Function ExcelValueToRibbonValue(ByVal value As Object) As String
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
        If TypeOf value Is DateTime Then
            Dim dateValue As DateTime = CDate(value)
            If dateValue.TimeOfDay = TimeSpan.Zero Then Return dateValue.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            Return dateValue.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is IFormattable Then Return DirectCast(value, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture)
        Return value.ToString()
    End Function

    ''' <summary>Every line end (CR LF, LF or CR) becomes CR LF.</summary>
    Friend Shared Function FormatSqlLineEnd(ByVal commandText As String) As String
        If String.IsNullOrEmpty(commandText) Then Return commandText
        Return commandText.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf)
    End Function

    ''' <summary>
    ''' Line ends as CR LF, trailing blanks removed, and a closing ";" added when the code has
    ''' none, so that copies of the code follow each other as separate commands.
    ''' </summary>
    Friend Shared Function FormatSqlCommandEnd(ByVal commandText As String) As String
        If String.IsNullOrEmpty(commandText) Then Return commandText
        Dim text As String = FormatSqlLineEnd(commandText).TrimEnd()
        If text.Length > 0 AndAlso Not text.EndsWith(";", StringComparison.Ordinal) Then text &= ";"
        Return text
    End Function
End Class
