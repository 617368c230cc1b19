' Turns text cells of an Object(,) array indexed (column, row) into Double or DateTime values in
' place. CleanArray samples up to 100 rows after row 0 in each column. TestType then narrows
' working copies of the candidate number cultures and date formats through TestCanDouble and
' TestCanDate, which remove each entry a sample fails. The first surviving culture or format is
' applied to every row of the column by ChangeToDouble or ChangeToDate, and cells that still fail
' to parse stay as strings. Placeholder markers and "nan" become Nothing.
Imports System.Globalization

''' <summary>
''' Recognizes Doubles and Dates, and changes string values to its real types: Double and DateTime.
''' </summary>
Friend NotInheritable Class DataCleaner
	Private Sub New()
	End Sub

	''' <summary>
	''' Unknown marks a column not yet tested; TestType only proceeds when it finds that value.
	''' </summary>
	Private Enum DataType
        Unknown
		StringType
		DoubleType
		IntegerType
		DateType
    End Enum

#Region "GetNumberFormats"

    ''' <summary>
    ''' Get all the numbers formats which this code can understands.
    ''' </summary>
    ''' <returns>CultureInfo list.</returns>
    Friend Shared Function GetNumberFormats() As IList(Of CultureInfo)
        ' Each New CultureInfo("") is a separate writable invariant-based instance, so each can
        ' take its own separators below; the order decides which culture wins when several parse
        ' every sample.
        Dim result = New List(Of CultureInfo) From {
            New CultureInfo(""),
            New CultureInfo(""),
            New CultureInfo(""),
            New CultureInfo("")
        }

        ' Dot decimal with comma groups; the four entries pair each decimal mark with the other
        ' mark as group separator and with a space group.
        With result(0).NumberFormat
            .NumberDecimalSeparator = "."
            .CurrencyDecimalSeparator = "."
            .NumberGroupSeparator = ","
            .CurrencyGroupSeparator = ","
        End With

        With result(1).NumberFormat
            .NumberDecimalSeparator = "."
            .CurrencyDecimalSeparator = "."
            .NumberGroupSeparator = " "
            .CurrencyGroupSeparator = " "
        End With

        With result(2).NumberFormat
            .NumberDecimalSeparator = ","
            .CurrencyDecimalSeparator = ","
            .NumberGroupSeparator = "."
            .CurrencyGroupSeparator = "."
        End With

        With result(3).NumberFormat
            .NumberDecimalSeparator = ","
            .CurrencyDecimalSeparator = ","
            .NumberGroupSeparator = " "
            .CurrencyGroupSeparator = " "
        End With

        Return result
    End Function

#End Region

#Region "GetDateFormats"

    ''' <summary>
    ''' Get all the date-time formats which this code can understands.
    ''' </summary>
    ''' <returns>Tuple list (CultureInfo, Format).</returns>
    Friend Shared Function GetDateFormats() As IList(Of Tuple(Of CultureInfo, String))
        ' Order matters: TestType uses the first format left after filtering, so the en-US
        ' standard patterns take precedence over the invariant and custom ones.
        Dim result = New List(Of Tuple(Of CultureInfo, String))
        Dim ci As CultureInfo

		ci = New CultureInfo("en-US")
		result.Add(New Tuple(Of CultureInfo, String)(ci, "g"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "G"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "D"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "f"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "F"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "O"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "R"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "s"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "t"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "T"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "u"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "U"))

		ci = CultureInfo.InvariantCulture
		result.Add(New Tuple(Of CultureInfo, String)(ci, "g"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "G"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "D"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "f"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "F"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "O"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "R"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "s"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "t"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "T"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "u"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "U"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "yyyy-MM-dd HH:mm:ss.fff"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "yyyy-MM-dd HH:mm:ss"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "yyyy-MM-dd HH:mm"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "yyyy-MM-dd"))

		result.Add(New Tuple(Of CultureInfo, String)(ci, "yyyyMMdd HH:mm:ss.fff"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "yyyyMMdd HH:mm:ss"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "yyyyMMdd HH:mm"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "yyyyMMdd"))

		' Backslashes make / and . literal rather than the culture's date separator; since d and M
		' accept one or two digits, a value like 3/4/2020 fits both day-first and month-first
		' entries, and the earlier survivor wins.
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d\/M\/yyyy HH:mm:ss"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d\/M\/yyyy HH:mm"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d\/M\/yyyy"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d\.M\.yyyy HH:mm:ss"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d\.M\.yyyy HH:mm"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d\.M\.yyyy"))

		result.Add(New Tuple(Of CultureInfo, String)(ci, "M\/d\/yyyy HH:mm:ss"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "M\/d\/yyyy HH:mm"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "M\/d\/yyyy"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "M\.d\.yyyy HH:mm:ss"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "M\.d\.yyyy HH:mm"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "M\.d\.yyyy"))

		' MMM is matched against the invariant culture's abbreviated month names.
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d-MMM-yyyy HH:mm:ss"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d-MMM-yyyy HH:mm"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d-MMM-yyyy"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d-MMM-yy HH:mm:ss"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d-MMM-yy HH:mm"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "d-MMM-yy"))

		result.Add(New Tuple(Of CultureInfo, String)(ci, "MMM d, yyyy HH:mm:ss"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "MMM d, yyyy HH:mm"))
		result.Add(New Tuple(Of CultureInfo, String)(ci, "MMM d, yyyy"))

		Return result
	End Function

#End Region

	''' <summary>
	''' Changes string values to its real types: Double and DateTime.
	''' </summary>
	''' <param name="dataArray">Data to clean up.</param>
	''' <remarks>Writes changes in original array.</remarks>
    Friend Shared Sub CleanArray(dataArray As Object(,))
		' Dimension 1 holds rows and row 0 is never sampled, so fewer than two rows leave nothing
		' to test.
		If dataArray.GetLength(1) < 2 Then return
		Dim emptyValues As HashSet(Of String) = New HashSet(Of String) FROM {"--", "-", "N/A", "null"}
		Dim numberFormats As IList(Of CultureInfo) = DataCleaner.GetNumberFormats()
		Dim dateFormats As IList(Of Tuple(Of CultureInfo, String)) = DataCleaner.GetDateFormats()
        Dim columnDatatype As DataType
        Dim culture As CultureInfo
        Dim dateFormat As Tuple(Of CultureInfo, String)
        ' Samples rows 1 through testValueCount: 100 when there are more than 100 rows, otherwise
        ' every row after row 0, e.g. 50 rows give rows 1 to 49.
        Dim testValueCount As Integer = If(dataArray.GetLength(1) > 100, 100, dataArray.GetLength(1) - 1)

		For columnIndex as Integer = 0 To dataArray.GetLength(0) - 1
			columnDatatype = DataType.Unknown
			culture = Nothing
			dateFormat = Nothing
			' Fresh copies per column because the tests remove entries from these lists;
			' columnDatatype is reset to Unknown, since TestType returns False otherwise.
			dim numberFormatsForColumn As List(Of CultureInfo) = New list(Of CultureInfo)(numberFormats)
			dim dateFormatsForColumn As List(Of Tuple(Of CultureInfo, String)) = New List(Of Tuple(Of CultureInfo, String))(dateFormats)
			IF NOT TestType(dataArray, columnIndex, testValueCount, emptyValues, numberFormatsForColumn, dateFormatsForColumn, columnDatatype, culture, dateFormat) THEN Continue For
			select case columnDatatype
				case DataType.DoubleType
					ChangeToDouble(dataArray, columnIndex, emptyValues, culture)
				case DataType.DateType
					ChangeToDate(dataArray, columnIndex, emptyValues, dateFormat)
            End Select
        Next
    End Sub

    Private Shared Sub ChangeToDouble(dataArray As Object(,), columnIndex As Integer, emptyValues As HashSet(Of String), culture As CultureInfo)
        Dim d As Double
        Dim s As String
        Dim value As Object

        ' Converts from row 0, so a row-0 cell that parses with the culture is changed too, while
        ' one that does not stays a string.
        For rowIndex as Integer = 0 To dataArray.GetLength(1) - 1
            value = dataArray(columnIndex, rowIndex)

            If value Is Nothing Then Continue For

            s = CStr(value)
			' Markers and "nan" match exactly and case-sensitively, so "NULL" or " null " are not
			' cleared here.
			If emptyValues.Contains(s) Then
				dataArray(columnIndex, rowIndex) = Nothing
            ElseIf String.Equals(s, "nan", StringComparison.Ordinal) Then
				dataArray(columnIndex, rowIndex) = Nothing
			Else
				' Values with a comma go through the detected culture with NumberStyles.Any; others
				' through it with NumberStyles.Number, which allows no currency symbol or exponent,
				' so "1.000" in a column of decimal commas is one thousand.
				IF s.IndexOf(","C) > 0 Then
					If Double.TryParse(s, NumberStyles.Any, culture, d) Then
						dataArray(columnIndex, rowIndex) = d
					End IF
				Elseif Double.TryParse(s, NumberStyles.Number, culture, d) Then
					dataArray(columnIndex, rowIndex) = d
				End IF
            End If
        Next
    End Sub

    Private Shared Sub ChangeToDate(dataArray As Object(,), columnIndex As Integer, emptyValues As HashSet(Of String), dateFormat As Tuple(Of CultureInfo, String))
        Dim d As DateTime
        Dim s As String
        Dim value As Object

        For rowIndex as Integer = 0 To dataArray.GetLength(1) - 1
            value = dataArray(columnIndex, rowIndex)

            If value Is Nothing Then Continue For

            s = CStr(value)
            If emptyValues.Contains(s) Then
                dataArray(columnIndex, rowIndex) = Nothing
            ElseIf String.Equals(s, "nan", StringComparison.Ordinal) Then
                dataArray(columnIndex, rowIndex) = Nothing
            ElseIf DateTime.TryParseExact(s, dateFormat.Item2, dateFormat.Item1, DateTimeStyles.NoCurrentDateDefault, d) Then
                dataArray(columnIndex, rowIndex) = d
            End If
        Next
    End Sub

    ''' <summary>
    ''' Guess, test the type of the array' column.
    ''' </summary>
    ''' <param name="dataArray">Array.</param>
    ''' <param name="columnIndex">The array' column index.</param>
    ''' <param name="columnDatatype">Predicted datatype.</param>
	''' <returns>TRUE if returned predicted datatype in columnDatatype parameter. In addition cultureInfo or dateFormat is also returned.</returns>
    Private Shared Function TestType(dataArray As Object(,), columnIndex As Integer, testValueCount As Integer, emptyValues As HashSet(Of String),
                    ByVal numberFormats As List(Of CultureInfo), ByVal dateFormats As List(Of Tuple(Of CultureInfo, String)),
                    ByRef columnDatatype As DataType,
                    ByRef culture As CultureInfo, ByRef dateFormat As Tuple(Of CultureInfo, String)
                    ) As Boolean

        ' A column whose type is already set is not retested.
        If columnDatatype <> DataType.Unknown Then Return False

        Dim canDouble As Boolean = True
        Dim canDate As Boolean = True
        Dim canNumberGroupComma As Boolean = True
        Dim canNumberGroupDot As Boolean = True
		' Start inverted so the first parsed date sets both bounds.
		Dim minDate As DateTime = DateTime.MaxValue
		Dim maxDate As DateTime = DateTime.MinValue
		Dim value As Object
		Dim s As String

		For rowIndex as Integer = 1 to testValueCount
			value = dataArray(columnIndex, rowIndex)

			If value Is Nothing Then Continue For
			' A single non-string sample leaves the whole column unchanged.
			If TypeOf value IS String Then
				s = CStr(value)
				If String.IsNullOrEmpty(s) Then Continue For
				If emptyValues.Contains(s) Then Continue For
				If String.Equals(s, "nan", StringComparison.Ordinal) Then Continue For
				IF canDouble Then TestCanDouble(s, numberFormats, canNumberGroupComma, canNumberGroupDot, canDouble)
				IF canDate Then TestCanDate(s, dateFormats, minDate, maxDate, canDate)

				' Once neither type is possible the result is False, so the remaining rows need
				' not be read.
				IF Not canDouble andalso Not canDate Then Exit for
			Else
				Return False
			End If
		Next

		' Group-separator evidence from all samples removes the cultures grouping with that mark;
		' a sample "1,5" clears canNumberGroupComma, so the culture grouping with commas is
		' dropped here.
		If canDouble Then
			For i As Integer = numberFormats.Count - 1 To 0 Step -1
				If numberFormats(i).NumberFormat.NumberGroupSeparator = "," AndAlso canNumberGroupComma = False Then
					numberFormats.RemoveAt(i)
				ElseIf numberFormats(i).NumberFormat.NumberGroupSeparator = "." AndAlso canNumberGroupDot = False Then
					numberFormats.RemoveAt(i)
				End If
			Next
			canDouble = (numberFormats.Count > 0)
        End If
		IF canDate Then
			' When both types fit, testValueCount above five and dates from 1970 to under five
			' years ahead favour dates, so values like 20210315 become DateTime through yyyyMMdd
			' rather than Double; with no usable samples the bounds keep their starting values and
			' pass both checks too.
			If canDouble AndAlso testValueCount > 5 Then
				If minDate >= #01/01/1970# Then
					If maxDate < Now.AddYears(5) Then canDouble = false
				End If
			End If
		End If

        If canDouble Then
			columnDatatype = DataType.DoubleType
			culture= numberFormats(0)
        ElseIf canDate Then
            columnDatatype = DataType.DateType
            dateFormat = dateFormats(0)
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Filters number formas: remove impossible numbers; possible canNumberGroupComma / canNumberGroupDot decrease.
    ''' </summary>
    Private Shared Sub TestCanDouble(s As String, numberFormats As List(Of CultureInfo),
                                     ByRef canNumberGroupComma As Boolean, ByRef canNumberGroupDot As Boolean, ByRef canDouble as Boolean
                                     )
        ' A leading zero not followed by a decimal mark, as in "007", rules out numbers so such
        ' codes keep their zeros; strings longer than 15 characters are rejected as well.
        If s.StartsWith("0", StringComparison.Ordinal) AndAlso Not s.StartsWith("0.", StringComparison.Ordinal) AndAlso Not s.StartsWith("0,", StringComparison.Ordinal) AndAlso Not String.Equals(s, "0", StringComparison.Ordinal) Then
            canDouble = False
        ElseIf s.Length > 15 Then
            canDouble = False
        End IF

        If canDouble Then
            Dim d As Double
            For i As Integer = numberFormats.Count - 1 To 0 Step -1
                ' Each culture that cannot parse this sample with NumberStyles.Any is dropped for
                ' the whole column.
                If Double.TryParse(s, NumberStyles.Any, numberFormats(i), d) = False Then
					numberFormats.RemoveAt(i)
				End IF
            Next
            canDouble = (numberFormats.Count > 0)
        End If

        ' With a single culture left there is nothing to choose between, so the separator guess is
        ' skipped.
        If canDouble AndAlso numberFormats.Count > 1 Then
            ' Try to guess the number formet
            If (canNumberGroupComma OrElse canNumberGroupDot) Then
                Dim commaPos As Integer = s.IndexOf(","C)
                Dim dotPos As Integer = s.IndexOf("."C)

                ' Only commas: "1,5" has commaPos 1 > 3 - 4, and in "1,2345" the fourth character
                ' after the comma is a digit, so both clear canNumberGroupComma, while "1,234"
                ' leaves it set.
                If commaPos > 0 AndAlso dotPos < 0 Then
                    commaPos = s.LastIndexOf(","C)
                    IF commaPos > s.Length - 4 Then
                        canNumberGroupComma = False
                    Else
                        IF commaPos < s.Length - 4 AndAlso "0123456789".IndexOf(s(commaPos + 4)) >=0 THen
                            canNumberGroupComma = False
                        End IF
                    End IF
                ElseIf dotPos > 0 AndAlso commaPos < 0 Then
                    dotPos = s.LastIndexOf("."C)
                    IF dotPos > s.Length - 4 Then
                        canNumberGroupDot = False
                    Else
                        IF dotPos < s.Length - 4 AndAlso  "0123456789".IndexOf(s(dotPos + 4)) >=0 THen
                            canNumberGroupDot = False
                        End IF
                    End IF
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters date-time formats.
    ''' </summary>
    Private Shared Sub TestCanDate(s As String, dateFormats As List(Of Tuple(Of CultureInfo, String)), ByRef minDate As DateTime, ByRef maxDate As DateTime, ByRef canDate As Boolean)
		Dim d As DateTime
        If canDate Then

			' Strings of four characters or fewer without a colon, such as "2020" or "12", mark
			' the column as not a date.
			IF s.Length <= 4 andalso s.IndexOfAny(New Char(){":"C})<0 Then
				canDate = False
				Exit sub
			End IF

            ' Every format that still parses the sample widens minDate and maxDate, so the range
            ' covers all matching formats, not only the one chosen later.
            For i As Integer = dateFormats.Count - 1 To 0 Step -1
				IF DateTime.TryParseExact( s, dateFormats(i).Item2, dateFormats(i).Item1, DateTimeStyles.NoCurrentDateDefault, d) Then
					IF minDate > d Then minDate = d
					IF maxDate < d Then maxDate = d
				Else
                    dateFormats.RemoveAt(i)
				End IF
            Next
            canDate = dateFormats.Count > 0
        End IF
    End Sub

End Class
