' Splits delimited text into columns and rows as a pull parser: ReadNext reports one state per
' call, and GetValue or GetUnquotedValue read the column just ended. ParseNext scans from a saved
' position to the next separator, line break or end of text. ReadNext then steps the reported
' state one enum value per call until it reaches what ParseNext found. Separators and line breaks
' between string delimiters are ignored, and blank lines produce no rows. The shared helpers drive
' the same parser to rewrite separators, and count rows with a simpler scan.
Imports System.Text

Public Class CsvReader
	Private Text As String
	Private ColumnSeparator As String
	Private ColumnSeparatorFirstChar As Char
	Private StringDelimiter As Char
	Private SearchChars() As Char

	''' <summary>
	''' Index where the next scan begins; it only moves forward across ParseNext calls.
	''' </summary>
	Private Current As Integer = 0

	Private QuotedDelimiter As String
	''' <summary>
	''' OutputState is what ReadNext last reported, and CurrentState is what ParseNext last reached;
	''' the enum's declared order lets ReadNext walk from the first up to the second.
	''' </summary>
	Private OutputState As CsvReaderState
	Private CurrentState As CsvReaderState

	Private ColumnStart As Integer = 0
	''' <summary>
	''' Bounds of the current column as [ColumnStart, ColumnEnd); starting ColumnEnd at -1 makes the
	''' first ColumnStart 0.
	''' </summary>
	Private ColumnEnd As Integer = -1

#Region "Static Methods"
	Public Shared Function ConvertColumnSeparator(ByVal text As String,
											ByVal columnSeparator As Char,
											ByVal stringDelimiter As Char,
											ByVal newColumnSeparator As Char) As String
		Dim parser = New CsvReader(text, columnSeparator, stringDelimiter)
		Dim sb = New StringBuilder()
		Dim value As String = Nothing
		Dim state As CsvReaderState = parser.ReadNext()

		Do Until state = CsvReaderState.FileEnd
			Select Case state
				Case CsvReaderState.ColumnEnd
					parser.GetValue(value)
					sb.Append(value)
					sb.Append(newColumnSeparator)
				Case CsvReaderState.RowEnd
					' Drops the separator appended after the row's last value before ending the
					' line.
					sb.Remove(sb.Length - 1, 1)
					sb.AppendLine()
			End Select
			state = parser.ReadNext()
		Loop

		Return sb.ToString()
	End Function

	Public Shared Function IsParsedTextTheSame(ByVal text As String, ByVal columnSeparator As Char, ByVal stringDelimiter As Char) As Boolean
		' Values are copied raw, so a mismatch comes from line breaks rewritten by AppendLine or
		' from blank lines the parser skips.
		Return String.Equals(text, ConvertColumnSeparator(text, columnSeparator, stringDelimiter, columnSeparator), StringComparison.Ordinal)
	End Function

	Public Shared Function GetRowCount(ByVal text As String, ByVal stringDelimiter As Char) As Integer
		If String.IsNullOrEmpty(text) Then Return 0

		Dim pos As Integer
		Dim searchChars() As Char = New Char(2) {stringDelimiter, ControlChars.Cr, ControlChars.Lf}
		Dim rowCount As Integer = 0
		Dim lastRowIndex As Integer = 0
		Dim isInString As Boolean = False
		Dim nextChar As String

		pos = text.IndexOfAny(searchChars)

		Do While pos >= 0
			nextChar = text.Substring(pos, 1)

			If nextChar = stringDelimiter Then
				isInString = Not isInString
			ElseIf nextChar = ControlChars.Cr OrElse nextChar = ControlChars.Lf Then
				If Not isInString Then
					' A run of line break characters counts once, so CR LF and blank lines add no
					' rows; for "a\r\nb", CR at 1 counts a row, LF at 2 only moves lastRowIndex to
					' 3, and the trailing "b" adds the second.
					If lastRowIndex = pos Then
						lastRowIndex = pos + 1
					Else
						rowCount += 1
						lastRowIndex = pos + 1
					End If
				End If
			End If

			pos = text.IndexOfAny(searchChars, pos + 1)
		Loop

		If lastRowIndex < text.Length Then
			rowCount += 1
		End If

		Return rowCount
	End Function

#End Region

#Region "Constructor"

	Public Sub New(ByVal text As String, ByVal columnSeparator As String, ByVal stringDelimiter As Char)
		Me.Text = text
		Me.ColumnSeparator = If(String.IsNullOrEmpty(columnSeparator), String.Empty, columnSeparator)
		Me.StringDelimiter = stringDelimiter
		Me.QuotedDelimiter = stringDelimiter & stringDelimiter
		Me.ColumnSeparatorFirstChar = If(String.IsNullOrEmpty(columnSeparator), ControlChars.NullChar, columnSeparator(0))

		' With no separator the null char stays out of the search set, so each row comes back as a
		' single column.
		If String.IsNullOrEmpty(columnSeparator) Then
			Me.SearchChars = New Char(2) {stringDelimiter, ControlChars.Cr, ControlChars.Lf}
		Else
			Me.SearchChars = New Char(3) {Me.ColumnSeparatorFirstChar, stringDelimiter, ControlChars.Cr, ControlChars.Lf}
		End If

		If String.IsNullOrEmpty(text) Then
			Me.OutputState = CsvReaderState.FileEnd
		Else
			Me.OutputState = CsvReaderState.FileStart
		End If
		Me.CurrentState = Me.OutputState
	End Sub

#End Region

#Region "Public Methods"

	Public Function ReadNext() As CsvReaderState
		If Me.OutputState < Me.CurrentState Then
			Me.OutputState += 1
		Else
			Me.ParseNext()
			If Me.OutputState = CsvReaderState.ColumnEnd Then
				Me.OutputState = CsvReaderState.ColumnStart
			ElseIf Me.CurrentState = CsvReaderState.FileEnd AndAlso Me.ColumnStart >= Me.ColumnEnd Then
				Me.OutputState = CsvReaderState.FileEnd
			ElseIf Me.OutputState = CsvReaderState.RowEnd Then
				Me.OutputState = CsvReaderState.RowStart
			Else
				Me.OutputState = CsvReaderState.RowStart
			End If
		End If
		Return Me.OutputState
	End Function

	Public Sub GetUnquotedValue(ByRef value As String)
		Me.GetValue(value)
		If value IsNot Nothing Then
			Dim v As String = value.Trim()

			Select Case v
				' Blank values and a bare doubled delimiter both read as Nothing; a wrapped value
				' loses its outer delimiters and each doubled delimiter becomes one.
				Case "", Me.QuotedDelimiter
					v = Nothing
				Case Else
					If v.Length > 1 AndAlso v.StartsWith(Me.StringDelimiter, StringComparison.Ordinal) AndAlso
					   v.EndsWith(Me.StringDelimiter, StringComparison.Ordinal) Then
						v = v.Substring(1, v.Length - 2)
						v = v.Replace(Me.QuotedDelimiter, Me.StringDelimiter)
					Else
						v = v.Replace(Me.QuotedDelimiter, Me.StringDelimiter)
					End If
			End Select

			value = v
		End If
	End Sub

	Public Sub GetValue(ByRef value As String)
		If Me.OutputState = CsvReaderState.ColumnEnd Then
			If Me.ColumnStart >= Me.ColumnEnd Then
				value = Nothing
			Else
				value = Me.Text.Substring(Me.ColumnStart, Me.ColumnEnd - Me.ColumnStart)
			End If
		Else
			value = Nothing
		End If
	End Sub

#End Region

	Private Sub ParseNext()
		' After a multi-character separator, skip all of it; after a one-character separator or a
		' line break, skip one character.
		If Me.CurrentState = CsvReaderState.ColumnEnd AndAlso Me.ColumnSeparator.Length > 1 Then
			Me.ColumnStart = Me.ColumnEnd + Me.ColumnSeparator.Length
		Else
			Me.ColumnStart = Me.ColumnEnd + 1
		End If

		Dim pos As Integer
		' Reset for each column; every delimiter toggles it, so a doubled delimiter inside a
		' string leaves it set.
		Dim isInString As Boolean = False

		Do
			pos = Me.Text.IndexOfAny(Me.SearchChars, Me.Current)
			If pos < 0 Then Exit Do

			Me.Current = pos + 1
			Dim c = Me.Text(pos)

			If c = Me.ColumnSeparatorFirstChar Then
				If isInString Then Continue Do

				If Me.ColumnSeparator.Length > 1 Then
					If pos <= Me.Text.Length - Me.ColumnSeparator.Length Then
						If Me.Text.Substring(pos, Me.ColumnSeparator.Length) = Me.ColumnSeparator = False Then
							Continue Do
						End If
						' The next scan starts after the whole separator, not inside it.
						Me.Current = pos + Me.ColumnSeparator.Length
					Else
						Continue Do
					End If
				End If
				Me.CurrentState = CsvReaderState.ColumnEnd
				Me.ColumnEnd = pos
				Return

			ElseIf c = Me.StringDelimiter Then
				isInString = Not isInString

			ElseIf c = ControlChars.Cr Then
				If isInString Then Continue Do
				' A break right at the start of a column after a row end, such as the LF of CR LF
				' or a blank line, is skipped by moving ColumnStart past it.
				If Me.CurrentState <> CsvReaderState.RowEnd OrElse pos > Me.ColumnStart Then
					Me.CurrentState = CsvReaderState.RowEnd
					Me.ColumnEnd = pos
					Return
				Else
					Me.ColumnStart = pos + 1
				End If

			ElseIf c = ControlChars.Lf Then
				If isInString Then Continue Do
				If Me.CurrentState <> CsvReaderState.RowEnd OrElse pos > Me.ColumnStart Then
					Me.CurrentState = CsvReaderState.RowEnd
					Me.ColumnEnd = pos
					Return
				Else
					Me.ColumnStart = pos + 1
				End If
			End If
		Loop

		' No separator or break remains, so the rest of the text is the last column.
		Me.ColumnEnd = Me.Text.Length
		Me.CurrentState = CsvReaderState.FileEnd
	End Sub

End Class
